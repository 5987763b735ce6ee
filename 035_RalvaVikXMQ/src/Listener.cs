/*
 * Agent that publishes received bus messages on its "Output" endpoint.
 */
namespace RalvaVik.XMQ
{
    public class Listener : BaseAgent
    {
        public const string OutputEndpoint = "Output";

        public Listener() : base(OutputEndpoint)
        {
        }
    }
}
