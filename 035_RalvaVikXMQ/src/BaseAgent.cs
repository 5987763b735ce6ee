/*
 * Runs a small NetMQ publish/subscribe bus inside an agent: each agent connects a dealer socket to
 * its configured address and, while that address's port is free on this host, also binds the
 * router that relays messages between dealers. Config turns the stored parameters into the
 * address, identity, subscription list and optional CURVE key pair, and also builds the settings
 * form and its validation messages. Create hands these values to Logic, so Start and Destroy need
 * Create to have run first. Data given to Logic.Receive goes out as MSG frames; the router
 * forwards it to each dealer subscribed to the sender's identity, and each of those dealers
 * publishes a one-row JSON event through OnPublish. A heartbeat exchanges ACK frames with the
 * router and, when no reply comes, retries binding the router itself, while key decryption and
 * variable lookup are handed to the host through request events.
 */
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.Collections.Concurrent;
using System.Diagnostics.CodeAnalysis;
using System.Diagnostics;
using System.Threading;
using System.Threading.Tasks;
using System.Text;
using System.Linq;
using System.Text.RegularExpressions;
using XMIoT.Framework;
using XMIoT.Framework.Settings;
using XMIoT.Framework.Settings.Enums;
using NetMQ;
using NetMQ.Sockets;
using Bogus.DataSets;
using Attribute = XMIoT.Framework.Attribute;
using Group = XMIoT.Framework.Settings.Group;

namespace RalvaVik.XMQ
{
    /// <summary>
    /// Host-facing agent: Validate and GetConfigurationTemplate build a throwaway Config from the
    /// given parameters, and only Create keeps state, in AgentLogic.
    /// </summary>
    public abstract class BaseAgent : IAgent, IUsesVariable
    {
        /// <summary>
        /// Read-only view of one parameter set; every property reads the parameters again on each
        /// access, so variable lookups and decryption run every time a getter is called.
        /// </summary>
        internal class Config
        {
            private readonly BaseAgent Parent;
            private readonly Configuration Configuration;

            private string zMQAddress => Configuration["zMQAddress"];
            /// <summary>
            /// Resolved through the host's variable event without decryption; only read when
            /// UseVariables is true.
            /// </summary>
            private string zMQAddressVar => Parent.GetVariable(Configuration["zMQAddressVar"], false);
            private string zMQIdentity => Configuration["zMQIdentity"];
            private string zMQSubscriptions => Configuration["zMQSubscriptions"];
            /// <summary>
            /// A missing or unparsable flag counts as false, and so does UseAuth below.
            /// </summary>
            private bool UseVariables => bool.TryParse(Configuration["UseVariables"], out var value) && value;
            private bool UseAuth => bool.TryParse(Configuration["UseAuth"], out var value) && value;
            /// <summary>
            /// Stored key text goes through the host's decrypt event, while the variable form below
            /// asks the host to decrypt the variable's value.
            /// </summary>
            private string CurveServerKey => Parent.Decrypt(Configuration["CurveServerKey"]);
            private string CurveServerKeyVar => Parent.GetVariable(Configuration["CurveServerKeyVar"], true);

            public Config(BaseAgent parent, Configuration configuration)
            {
                Parent = parent;
                Configuration = configuration;
            }
            public Config(BaseAgent parent, IDictionary<string, string> parameters) : this(parent, new Configuration { Parameters = parameters }) { }

            public string GetAddress()
            {
                return UseVariables ? zMQAddressVar : zMQAddress;
            }

            public string GetIdentity()
            {
                return zMQIdentity;
            }

            public string[] GetSubscriptions()
            {
                // Splits on commas without trimming, so "a, b" gives "a" and " b"; empty or
                // whitespace input gives an empty array. Each entry is matched by the router
                // against publishers' identities.
                return !string.IsNullOrWhiteSpace(zMQSubscriptions) ? zMQSubscriptions.Split(',') : new string[] { };
            }

            /// <summary>
            /// Null when authentication is off, which makes both key getters return null and leaves
            /// the sockets without CURVE.
            /// </summary>
            private string GetServerKeyString()
            {
                if (!UseAuth)
                    return null;
                return UseVariables ? CurveServerKeyVar : CurveServerKey;
            }

            private JObject GetServerPublicObject()
            {
                var value = GetServerKeyString();
                // The key is Base64 of UTF-8 JSON holding Z85 "public" and "private" keys, the
                // shape made by the generate button; a malformed value throws here instead of
                // returning null.
                return !string.IsNullOrWhiteSpace(value) ? JObject.Parse(Encoding.UTF8.GetString(Convert.FromBase64String(value))) : null;
            }

            /// <summary>
            /// Both halves come from one combined key: the dealer trusts the router through the
            /// public half, and a router bound by this agent serves with the private half.
            /// </summary>
            public string GetServerPublicKey()
            {
                return GetServerPublicObject()?.Value<string>("public");
            }


            /// <summary>
            /// Decodes the whole key again instead of reusing the result from GetServerPublicKey.
            /// </summary>
            public string GetServerPrivateKey()
            {
                return GetServerPublicObject()?.Value<string>("private");
            }

            /// <summary>
            /// Fills the settings form from the stored parameters, shows exactly one field of each
            /// direct/variable pair, and supplies defaults before serialising the form back to
            /// text.
            /// </summary>
            public string GetConfigurationTemplate(string template)
            {
                // The generate group shows only while UseAuth is checked; the output box is
                // cleared and hidden on each pass unless the button is set in this round.
                void HandleKeyGeneration(Settings settings)
                {
                    CheckBox useAuth = settings.Find<CheckBox>("UseAuth");
                    TextBox generateKeyBox = settings.Find<TextBox>("GenerateKeyBox");
                    generateKeyBox.Value = string.Empty;
                    generateKeyBox.Visible = false;
                    settings.Find<Group>("GenerateKeyGroup").Visible = useAuth.Value;
                    if (!useAuth.Value)
                        return;
                    Title title = settings.Find<Title>("GenerateKeyTitle");
                    title.TitleStyle = TitleStyle.Plain;
                    title.Caption = "XMQ agents can only connect to another XMQ agent if both use the same generated key. Click this button to generate a new valid key.";
                    Button button = settings.Find<Button>("GenerateKeyButton");
                    // A true button value triggers one generation; it is reset to false so the
                    // next render of the form does not make another key.
                    if (button.Value)
                    {
                        button.Value = false;
                        // A fresh random CURVE pair; the same Base64 string must be saved on every
                        // agent sharing the bus, since the router and the dealers each take their
                        // half from it.
                        NetMQCertificate pair = new NetMQCertificate();
                        JObject value = new JObject
                    {
                      {
                        "public",
                        pair.PublicKeyZ85
                      },
                      {
                        "private",
                        pair.SecretKeyZ85
                      }
                    };
                        // Compact JSON, then UTF-8, then Base64: the exact reverse of the decoding
                        // in GetServerPublicObject and Validate.
                        generateKeyBox.Value = Convert.ToBase64String(Encoding.UTF8.GetBytes(value.ToString(Newtonsoft.Json.Formatting.None, new Newtonsoft.Json.JsonConverter[0])));
                        generateKeyBox.Visible = true;
                        title.TitleStyle = TitleStyle.Shaded;
                        title.Caption = "Key generated. To use it, copy this key and save it to the Server Key setting or a secure variable.";
                    }
                }

                // With auth off both key fields are hidden and optional; with it on, UseVariables
                // picks which of the two is shown and required.
                void HandleAuthSettings(Settings settings)
                {
                    CheckBox useAuth = settings.Find<CheckBox>("UseAuth");
                    TextBox serverKey = settings.Find<TextBox>("CurveServerKey");
                    VariableBox serverKeyVar = settings.Find<VariableBox>("CurveServerKeyVar");
                    if (!useAuth.Value)
                    {
                        serverKeyVar.Required = false;
                        serverKeyVar.Visible = false;
                        serverKey.Required = false;
                        serverKey.Visible = false;
                    }
                    else
                    {
                        CheckBox useVariables = settings.Find<CheckBox>("UseVariables");
                        serverKey.Visible = serverKey.Required = !useVariables.Value;
                        serverKeyVar.Visible = serverKeyVar.Required = useVariables.Value;
                    }
                }

                Settings settings = Settings.Parse(template);
                // Populated before the Find calls so the visibility rules below see the saved
                // checkbox values.
                new Populator(Configuration.Parameters, true).Populate(settings);
                CheckBox useVariablesBox = settings.Find<CheckBox>("UseVariables");
                TextBox identityBox = settings.Find<TextBox>("zMQIdentity");
                TextBox addressBox = settings.Find<TextBox>("zMQAddress");
                VariableBox addressVarBox = settings.Find<VariableBox>("zMQAddressVar");
                TokenBox subscriptionsBox = settings.Find<TokenBox>("zMQSubscriptions");
                addressBox.Visible = addressBox.Required = !useVariablesBox.Value;
                addressVarBox.Visible = addressVarBox.Required = useVariablesBox.Value;
                HandleAuthSettings(settings);
                HandleKeyGeneration(settings);
                if (string.IsNullOrEmpty(identityBox.Value))
                    identityBox.Value = $"{new Commerce("en").Color()}-{new Hacker("en").Noun()}".Replace(" ", "-");
                if (string.IsNullOrEmpty(addressBox.Value))
                    addressBox.Value = "tcp://127.0.0.1:5555";
                return settings.ToString();
            }


            /// <summary>
            /// Returns numbered messages, or an empty array when the parameters are usable; checks
            /// run in the order identity, address, auth.
            /// </summary>
            public string[] Validate()
            {
                List<string> errors = new List<string>();

                // Checks only the key source that is in use: an empty key gives one message and
                // stops, otherwise the key must decode and form a valid CURVE pair.
                void ValidateAuth()
                {
                    if (!UseAuth)
                        return;
                    string privateKeyCombinedBase64;
                    if (!UseVariables)
                    {
                        privateKeyCombinedBase64 = CurveServerKey;
                        if (string.IsNullOrWhiteSpace(privateKeyCombinedBase64))
                        {
                            AddError("Server Key must not be empty.");
                            return;
                        }
                    }
                    else
                    {
                        privateKeyCombinedBase64 = CurveServerKeyVar;
                        if (string.IsNullOrWhiteSpace(privateKeyCombinedBase64))
                        {
                            AddError("Server Key must be assigned a variable with a non-empty value.");
                            return;
                        }
                    }
                    try
                    {
                        byte[] bytes = Convert.FromBase64String(privateKeyCombinedBase64);
                        JObject element = JObject.Parse(Encoding.UTF8.GetString(bytes));
                        string publicKey = element.Value<string>("public");
                        // Building the certificate makes NetMQ check both Z85 keys; any failure
                        // from Base64, JSON or the keys gives the one generic message below.
                        new NetMQCertificate(element.Value<string>("private"), publicKey);
                    }
                    catch (Exception)
                    {
                        AddError("Server Key is not valid. Please generate and save another key.");
                    }
                }

                void AddError(string error)
                {
                    // Numbers follow insertion order: with identity and address both empty the
                    // result is "Error 1: Identity must not be empty." then "Error 2: Address must
                    // not be empty.".
                    errors.Add($"Error {errors.Count + 1}: " + error);
                }

                if (string.IsNullOrWhiteSpace(zMQIdentity))
                    AddError("Identity must not be empty.");

                if (!UseVariables)
                {
                    if (string.IsNullOrWhiteSpace(zMQAddress))
                        AddError("Address must not be empty.");
                }
                else
                {
                    if (string.IsNullOrWhiteSpace(zMQAddressVar))
                        AddError("Address must be assigned a variable with a non-empty value.");
                }

                ValidateAuth();

                return errors.ToArray();
            }

        }

        private const string PATTERN = @":(\d+)$";
        /// <summary>
        /// Set by Create; Start and Destroy dereference it without a null check.
        /// </summary>
        protected Logic AgentLogic;
        /// <summary>
        /// Endpoint name given to every OnPublish raised for received subscription data.
        /// </summary>
        private string SubscriptionEndpointName { get; }

        public long UniqueId { get; set; }

        public event EventHandler<OnPublishArgs> OnPublish;
        public event EventHandler<OnDecryptRequestArgs> OnDecryptRequest;
        public event EventHandler<OnVariableRequestArgs> OnVariableRequest;
        protected BaseAgent(string subscriptionEndpointName)
        {
            this.SubscriptionEndpointName = subscriptionEndpointName;
        }
        protected void Publish(OnPublishArgs args)
        {
            OnPublish?.Invoke(this, args);
        }

        protected void PublishSubscriptionData(JArray eventArray)
        {
            OnPublish?.Invoke(this, new OnPublishArgs(eventArray, SubscriptionEndpointName));
        }

        /// <summary>
        /// Raises the host's request event synchronously and reads back whatever the handler stored
        /// in the args.
        /// </summary>
        protected string Decrypt(string value)
        {
            OnDecryptRequestArgs e = new OnDecryptRequestArgs(value);
            OnDecryptRequest?.Invoke(this, e);
            return e.DecryptedValue;
        }

        /// <summary>
        /// Same pattern as Decrypt; decrypt tells the host whether the variable's value must be
        /// decrypted.
        /// </summary>
        protected string GetVariable(string name, bool decrypt)
        {
            OnVariableRequestArgs e = new OnVariableRequestArgs(name, decrypt);
            OnVariableRequest?.Invoke(this, e);
            return e.Value;
        }

        public string GetConfigurationTemplate(string template, IDictionary<string, string> parameters)
        {
            Config config = new Config(this, parameters);
            return config.GetConfigurationTemplate(template);
        }

        /// <summary>
        /// The four names match the keys of the JSON object built in Dealer_OnReceivedMessage.
        /// </summary>
        public virtual IEnumerable<Attribute> GetOutputAttributes(string endpoint, IDictionary<string, string> parameters)
        {
            return new Attribute[4]
            {
                new Attribute("Identity", Types.String),
                new Attribute("Action", Types.String),
                new Attribute("Data", Types.String),
                new Attribute("Timestamp", Types.String)
            };
        }

        /// <summary>
        /// Replaces any earlier Logic without destroying it; building Logic already creates the
        /// dealer socket and may bind the router.
        /// </summary>
        public void Create(Configuration configuration)
        {
            Config config = new Config(this, configuration);
            AgentLogic = new Logic(this,
                config.GetAddress(),
                config.GetIdentity(),
                config.GetSubscriptions(),
                config.GetServerPublicKey(),
                config.GetServerPrivateKey()
                );
        }

        public void Start()
        {
            AgentLogic.Start();
        }

        public void Destroy()
        {
            AgentLogic.Destroy();
        }


        public string[] Validate(IDictionary<string, string> parameters)
        {
            Config config = new Config(this, parameters);
            return config.Validate();
        }


        /// <summary>
        /// One agent's connection: a dealer always, a router only while this process holds the
        /// port, plus a heartbeat that decides when to retry the router.
        /// </summary>
        public class Logic
        {
            private readonly string Address;
            private readonly string Identity;
            private readonly string ServerPrivateKey;
            private readonly BaseAgent Parent;
            private readonly LogicDealer Dealer;
            private LogicRouter Router;
            /// <summary>
            /// Time since the last ACK from the router; once it passes 20 seconds a new ACK round
            /// starts.
            /// </summary>
            private readonly Stopwatch AliveCheckTimer;
            /// <summary>
            /// Time since the current ACK round began; once it passes 10 seconds without a reply
            /// the router bind is retried.
            /// </summary>
            private readonly Stopwatch AliveTimer;
            /// <summary>
            /// Written by the dealer's poller thread on ACK and by the heartbeat; false until the
            /// first ACK arrives.
            /// </summary>
            private bool ValidConnection;
            private readonly CancellationTokenSource CancellationTokenSource;

            public Logic(BaseAgent parent, string address, string identity, string[] subscriptions, string serverPublicKey, string serverPrivateKey)
            {
                this.Parent = parent;
                this.Address = address;
                this.Identity = identity;
                this.ServerPrivateKey = serverPrivateKey;
                this.CancellationTokenSource = new CancellationTokenSource();

                // Handlers attach before Start so an ACK arriving right after connect reaches
                // them.
                this.Dealer = new LogicDealer(Identity, subscriptions, serverPublicKey);
                Dealer.OnRouterAck += Dealer_OnRouterAck;
                Dealer.OnReceivedMessage += Dealer_OnReceivedMessage;

                // Binds the router at once if the port is free; if another process holds it, this
                // agent is only a dealer until a later retry succeeds.
                Match m = Regex.Match(Address, PATTERN);
                if (m.Success)
                {
                    if (LogicRouter.TryCreate(m.Groups[1].Value, serverPrivateKey, out LogicRouter router))
                        Router = router;
                }

                AliveCheckTimer = new Stopwatch();
                AliveTimer = new Stopwatch();
            }

            public void Start()
            {
                // Connects and queues the first ACK; the heartbeat then checks every 5 seconds
                // until Destroy cancels it.
                Dealer.Start(Address);

                AliveCheckTimer.Start();
                AliveTimer.Start();
#pragma warning disable CS4014
                Task.Run(() => Heartbeat(), CancellationTokenSource.Token);
#pragma warning restore CS4014
            }



            private void Dealer_OnReceivedMessage(object sender, Message message)
            {
                // Identity is the publishing dealer, since the router fills the sender frame from
                // the original sender; each message becomes its own one-element array with a UTC
                // round-trip timestamp.
                var eventObject = new JObject()
                {
                    ["Identity"] = message.Identity,
                    ["Action"] = message.Action,
                    ["Data"] = message.Data,
                    ["Timestamp"] = DateTime.UtcNow.ToString("o")
                };

                var eventArray = new JArray() { eventObject };

                this.Parent.PublishSubscriptionData(eventArray);
            }

            private void Dealer_OnRouterAck(object sender, EventArgs e)
            {
                // Runs on the dealer's poller thread.
                ValidConnection = true;
                AliveCheckTimer.Restart();
            }

            /// <summary>
            /// Cancellation during the delay is swallowed so the loop exits through its condition.
            /// </summary>
            private async Task Heartbeat()
            {
                while (!CancellationTokenSource.IsCancellationRequested)
                {
                    CheckAlive();
                    try
                    {
                        await Task.Delay(TimeSpan.FromSeconds(5), CancellationTokenSource.Token);
                    }
                    catch (TaskCanceledException) { }
                }
            }

            /// <summary>
            /// Checks run about every 5 s: with ACKs stopped, the first check past 20 s resets both
            /// timers and queues an ACK, and the first check more than 10 s after that tries the
            /// router. Before the first ACK, a check more than 10 s after Start also tries it.
            /// </summary>
            private void CheckAlive()
            {
                if (AliveCheckTimer.Elapsed.TotalSeconds > 20)
                {
                    AliveCheckTimer.Restart();
                    AliveTimer.Restart();
                    ValidConnection = false;
                    Dealer.QueueACK();
                }

                if (ValidConnection == false)
                {
                    if (AliveTimer.Elapsed.TotalSeconds > 10)
                        TestRouterCreate();
                }
            }

            /// <summary>
            /// Returns true at once while a router exists. A new router binds only once the port's
            /// previous holder has released it, and this dealer then queues its subscriptions again
            /// so the new router's empty table learns them.
            /// </summary>
            private bool TestRouterCreate()
            {
                Console.BackgroundColor = ConsoleColor.Blue;
                Console.ForegroundColor = ConsoleColor.White;
                Console.ResetColor();
                if (Router != null)
                    return true;
                Match m = Regex.Match(Address, PATTERN);
                if (m.Success)
                {
                    if (LogicRouter.TryCreate(m.Groups[1].Value, ServerPrivateKey, out LogicRouter router))
                    {
                        Router = router;
                        SubscribeToTopics();
                        return true;
                    }
                }
                return false;
            }


            private void SubscribeToTopics()
            {
                Dealer.SubscribeToTopics();
            }

            /// <summary>
            /// Host data enters here: the heartbeat check runs first, then the data is queued as an
            /// MSG for the dealer's poller to send.
            /// </summary>
            public void Receive(string data)
            {
                CheckAlive();
                Dealer.Send(data);
            }

            public void Destroy()
            {
                // Cancelled before the token source is disposed so the heartbeat's delay ends; the
                // dealer then goes down before the router.
                CancellationTokenSource.Cancel();
                CancellationTokenSource.Dispose();
                AliveCheckTimer.Stop();
                AliveTimer.Stop();
                Dealer.Destroy();
                Router?.Destroy();
            }


        }

        /// <summary>
        /// Client side of the bus: frames go out from the poller's SendReady handler, and other
        /// threads hand work to it through SendAck and Messages.
        /// </summary>
        public class LogicDealer
        {
            private readonly string Identity;
            private readonly DealerSocket Socket;
            private readonly NetMQPoller Poller;
            /// <summary>
            /// Pairs of action code and data, sent in enqueue order by the outgoing handler.
            /// </summary>
            private readonly ConcurrentQueue<(string MsgCode, string Data)> Messages;
            private readonly string[] Subscriptions;
            /// <summary>
            /// Set from the heartbeat thread and cleared on the poller thread once both ACK frames
            /// are sent.
            /// </summary>
            private bool SendAck;
            public event EventHandler OnRouterAck;
            public event EventHandler<Message> OnReceivedMessage;

            public LogicDealer(string identity, string[] subscriptions, string serverPublicKey)
            {
                Identity = identity;
                Subscriptions = subscriptions;
                Messages = new ConcurrentQueue<(string MsgCode, string Data)>();
                Socket = new DealerSocket();
                Socket.ReceiveReady += HandleDealerIncomingMessages;
                Socket.SendReady += HandleDealerOutgoingMessages;
                // The router sees this identity as the sender, routes replies by it, and other
                // dealers subscribe to it as a topic.
                Socket.Options.Identity = Encoding.UTF8.GetBytes(identity);
                // Without a key the socket stays plain; with one, it trusts the router's public
                // key and uses a new random client certificate.
                if (!string.IsNullOrWhiteSpace(serverPublicKey))
                {
                    Socket.Options.CurveServerCertificate = NetMQCertificate.FromPublicKey(serverPublicKey);
                    Socket.Options.CurveCertificate = new NetMQCertificate();
                }
                Poller = new NetMQPoller { Socket };

            }

            /// <summary>
            /// The poller starts before connecting, and the queued ACK is the first message that
            /// makes the router register this dealer.
            /// </summary>
            public void Start(string address)
            {
                Poller.RunAsync();
                Socket.Connect(address);
                QueueACK();
            }

            public void Destroy()
            {
                Socket.ReceiveReady -= HandleDealerIncomingMessages;
                Socket.SendReady -= HandleDealerOutgoingMessages;
                Poller.StopAsync();
                Poller.Dispose();
                // Tells the broker to drop this dealer and its subscriptions before the socket
                // closes, without waiting when the message cannot be taken at once.
                if (Socket.TrySendFrame("CLS", true))
                    Socket.TrySendFrame("CLS");
                Socket.Close();
                Socket.Dispose();
            }

            private void HandleDealerOutgoingMessages(object sender, NetMQSocketEventArgs eventArgs)
            {
                // An ACK is two frames, "ACK" and "ACK"; the router reads the first as the action
                // and does not use the data.
                if (SendAck && Socket.TrySendFrame("ACK", true))
                {
                    Socket.SendFrame("ACK");
                    SendAck = false;
                }
                // A message leaves the queue only when the socket takes it at once, so the poller
                // never waits on a broker that cannot be reached and can still be stopped.
                while (Messages.TryPeek(out var message) && Socket.TrySendFrame(message.MsgCode, true))
                {
                    Socket.SendFrame(message.Data);
                    Messages.TryDequeue(out _);
                }
            }

            public void QueueACK()
            {
                SendAck = true;
            }

            public void QueueMessage(string msgCode, string data)
            {
                Messages.Enqueue((msgCode, data));
            }

            /// <summary>
            /// The router consumes the recipient frame, so frames arriving here are sender, action
            /// and data.
            /// </summary>
            private void HandleDealerIncomingMessages(object sender, NetMQSocketEventArgs eventArgs)
            {
                NetMQMessage multiPartMessage = null;
                if (Socket.TryReceiveMultipartMessage(ref multiPartMessage))
                {
                    Message message = Message.FromNetMQMessage(multiPartMessage);
                    if (message.Identity != null)
                        ProcessMessageDealer(message);
                }
            }

            /// <summary>
            /// ACK confirms the link, MSG carries subscribed data, and SUB is the router's
            /// ("ROUTER", "SUB", "REQ") request to resend all subscriptions.
            /// </summary>
            private void ProcessMessageDealer(Message message)
            {
                switch (message.Action)
                {
                    case "ACK":
                        OnRouterAck?.Invoke(this, EventArgs.Empty);
                        break;
                    case "MSG":
                        OnReceivedMessage?.Invoke(this, message);
                        break;
                    case "SUB":
                        SubscribeToTopics();
                        break;
                    default:
                        break;
                }
            }

            /// <summary>
            /// Queues one SUB per topic; repeating it adds nothing, since the router lists each
            /// identity under a topic only once.
            /// </summary>
            public void SubscribeToTopics()
            {
                if (Subscriptions != null)
                {
                    foreach (var topic in Subscriptions)
                        QueueMessage("SUB", topic);
                }
            }

            public void Send(string data)
            {
                QueueMessage("MSG", data);
            }

        }


        /// <summary>
        /// Broker side, one per port on a host, relaying each MSG to every dealer subscribed to the
        /// sender's identity; its dictionaries and queue are touched only from handlers on its
        /// poller thread.
        /// </summary>
        public class LogicRouter
        {
            private readonly RouterSocket Socket;
            private readonly NetMQPoller Poller;
            /// <summary>
            /// Identity to pending-ACK flag: true means the dealer sent ACK and the reply has not
            /// gone out yet.
            /// </summary>
            private readonly Dictionary<string, bool> ConnectedDealers;
            /// <summary>
            /// Topic, which is a publisher's identity, to the identities subscribed to it.
            /// </summary>
            private readonly Dictionary<string, List<string>> DealerSubscriptionLookup;
            private readonly ConcurrentQueue<(string Recipient, string Sender, string MsgCode, string Data)> Messages;
            /// <summary>
            /// Returns false only when the port is already in use; other exceptions, such as from a
            /// port number outside the TCP range, leave the method.
            /// </summary>
            public static bool TryCreate(string port, string serverPrivateKey, [NotNullWhen(true)] out LogicRouter router)
            {
                router = null;
                var socket = new RouterSocket();
                try
                {
                    if (!string.IsNullOrWhiteSpace(serverPrivateKey))
                    {
                        socket.Options.CurveServer = true;
                        socket.Options.CurveCertificate = NetMQCertificate.CreateFromSecretKey(serverPrivateKey);
                    }
                    // Binds on all interfaces with the given port.
                    // Mono adds SO_REUSEPORT to the bind, so a second router would share the port: an exclusive probe fails first.
                    var probe = new System.Net.Sockets.TcpListener(System.Net.IPAddress.Any, int.Parse(port)); probe.Start(); probe.Stop();
                    // Binds the same port right after the probe has released it; a NetMQ
                    // address-in-use error here is also caught below.
                    socket.Bind("tcp://*:" + port);
                    router = new LogicRouter(socket);
                    return true;
                }
                catch (Exception ex) when ((ex as NetMQException)?.ErrorCode == ErrorCode.AddressAlreadyInUse || (ex as System.Net.Sockets.SocketException)?.SocketErrorCode == System.Net.Sockets.SocketError.AddressAlreadyInUse)
                {
                    socket.Dispose();
                    return false;
                }
            }


            private LogicRouter(RouterSocket socket)
            {
                ConnectedDealers = new Dictionary<string, bool>();
                DealerSubscriptionLookup = new Dictionary<string, List<string>>();
                Messages = new ConcurrentQueue<(string Recipient, string Sender, string MsgCode, string Data)>();
                Socket = socket;
                Poller = new NetMQPoller { Socket };
                // Handlers run on the poller started here, so the router is live as soon as
                // TryCreate returns true.
                Socket.ReceiveReady += (s, e) => HandleRouterIncomingMessages();
                Socket.SendReady += (s, e) => HandleRouterOutgoingMessages();
                Poller.RunAsync();
            }


            public void Destroy()
            {
                Poller.StopAsync();
                Poller.Dispose();
                Socket.Close();
                Socket.Dispose();
            }

            private void HandleRouterIncomingMessages()
            {
                NetMQMessage multiPartMessage = null;
                if (Socket.TryReceiveMultipartMessage(ref multiPartMessage))
                {
                    Message message = Message.FromNetMQMessage(multiPartMessage);
                    if (message.Identity != null)
                        ProcessMessageRouter(message);
                }
            }

            private void HandleRouterOutgoingMessages()
            {
                // Replies ROUTER/ACK/TRUE to each dealer whose ACK is pending and clears its flag;
                // ToList lets the loop write to the dictionary.
                foreach (var dealer in ConnectedDealers.ToList())
                {
                    if (dealer.Value == true)
                    {
                        Socket.SendMoreFrame(dealer.Key).SendMoreFrame("ROUTER").SendMoreFrame("ACK").SendFrame("TRUE");
                        ConnectedDealers[dealer.Key] = false;
                    }
                }
                while (Messages.TryDequeue(out var message))
                {
                    // Four frames: the router socket uses the recipient frame for routing and
                    // drops it, leaving sender, action and data for the dealer.
                    Socket.SendMoreFrame(message.Recipient).SendMoreFrame(message.Sender).SendMoreFrame(message.MsgCode).SendFrame(message.Data);
                }
            }

            private void ProcessMessageRouter(Message message)
            {
                // Any message first registers an unknown sender and asks it for its subscriptions,
                // so a router that starts late rebuilds its table from dealers already running.
                HandleDealers(message.Identity);
                switch (message.Action)
                {
                    case "ACK":
                        ActionRouterAcknowledge(message);
                        break;
                    case "SUB":
                        ActionRouterSubscribe(message);
                        break;
                    case "UNS":
                        ActionRouterUnsubscribe(message);
                        break;
                    case "CLS":
                        ActionDealerClose(message);
                        break;
                    case "MSG":
                        ActionRouterMessage(message);
                        break;
                    default:
                        break;
                }
            }

            private void HandleDealers(string identity)
            {
                if (!ConnectedDealers.ContainsKey(identity))
                {
                    ConnectedDealers.Add(identity, false);
                    QueueMessage(identity, "ROUTER", "SUB", "REQ");
                }
            }

            /// <summary>
            /// Data from a sender goes to each dealer listed under the sender's identity, with that
            /// identity as the sender frame; with no subscribers it is dropped.
            /// </summary>
            private void ActionRouterMessage(Message message)
            {
                if (DealerSubscriptionLookup.TryGetValue(message.Identity, out List<string> subscribers))
                {
                    foreach (var dealer in subscribers)
                        QueueMessage(dealer, message.Identity, "MSG", message.Data);
                }
            }

            /// <summary>
            /// Data names the topic; the list is removed once empty so unsubscribes leave no empty
            /// topics.
            /// </summary>
            private void ActionRouterUnsubscribe(Message message)
            {
                if (DealerSubscriptionLookup.TryGetValue(message.Data, out List<string> subscribers))
                {
                    subscribers.Remove(message.Identity);

                    if (subscribers.Count == 0)
                        DealerSubscriptionLookup.Remove(message.Data);
                }
            }

            /// <summary>
            /// Removes the dealer from every topic list; lists this empties stay in the lookup, as
            /// does the dealer's own topic key.
            /// </summary>
            private void ActionDealerClose(Message message)
            {
                ConnectedDealers.Remove(message.Identity);
                foreach (var dealer in DealerSubscriptionLookup)
                {
                    dealer.Value.Remove(message.Identity);
                }

            }

            /// <summary>
            /// Subscribing twice lists the identity once. Example: A sends SUB "B", then B sends
            /// MSG "x", and the router queues ("A", "B", "MSG", "x").
            /// </summary>
            private void ActionRouterSubscribe(Message message)
            {
                if (DealerSubscriptionLookup.TryGetValue(message.Data, out List<string> subscribers))
                {
                    if (!subscribers.Contains(message.Identity))
                        subscribers.Add(message.Identity);
                }
                else
                {
                    DealerSubscriptionLookup.Add(message.Data, new List<string>() { message.Identity });
                }
            }

            private void ActionRouterAcknowledge(Message message)
            {
                // Indexer assignment is enough because HandleDealers has already added the
                // identity.
                ConnectedDealers[message.Identity] = true;
            }

            /// <summary>
            /// Filled and drained on the poller thread; the next SendReady event sends everything
            /// queued.
            /// </summary>
            private void QueueMessage(string recipient, string sender, string msgCode, string data)
            {
                Messages.Enqueue((recipient, sender, msgCode, data));
            }
        }


    }
}
