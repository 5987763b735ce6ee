' Shows a DevExpress waiting indicator over a control while work runs, either through the UI
' thread or on a thread-pool task. Callers normally use the shared Current instance, so every
' start and stop goes through one lazily created TransitionManager. Execute and LongOperationOnUI
' run an action between starting and stopping the indicator, stopping it again before rethrowing a
' failure. The StartAnimation overloads add a default caption and a random line from Messages as
' the description, then pass everything to StartAnimator, which chooses the indicator style.
Imports DevExpress.Utils
Imports System.Threading
Imports System.Runtime.CompilerServices
Imports DevExpress.Utils.Animation
Imports AlreLor.CommonServiceProviders
Imports AlreLor.Extensions


Public Class WorkingIndicator
    ''' <summary>
    ''' Lazy with isThreadSafe True creates the single instance once, even if Current is first read
    ''' from several threads at the same time.
    ''' </summary>
    Private Shared m_SingletonObject As New Lazy(Of WorkingIndicator)(True)
    Public Shared ReadOnly Property Current() As WorkingIndicator
        Get
            Return m_SingletonObject.Value
        End Get
    End Property
    ''' <summary>
    ''' Created on first access and owned by this instance, so StopAnimation only affects indicators
    ''' started through this TransitionManager.
    ''' </summary>
    Dim m_TransitionManager As New Lazy(Of DevExpress.Utils.Animation.TransitionManager)(True)
    Public ReadOnly Property TransitionManager As DevExpress.Utils.Animation.TransitionManager
        Get
            Return Me.m_TransitionManager.Value
        End Get
    End Property
    Public Property DefaultDelay As Integer = 1500


    ''' <summary>
    ''' Because the function is Async, the ArgumentNullException checks surface through the returned
    ''' Task rather than at the call itself, so callers have to await the Task to see them.
    ''' </summary>
    Async Function Execute(owner As Control, onUiThread As Boolean, actionInTask As Action, Optional bShowAnimation As Boolean = True) As Task
        If owner Is Nothing Then Throw New ArgumentNullException(NameOf(owner))
        If (actionInTask Is Nothing) Then Throw New ArgumentNullException(NameOf(actionInTask))

        ' This branch stops the indicator after the action when bShowAnimation is True, but does
        ' not start one; starting is done only in the other branch.
        If onUiThread Then
            'long operation on the UI thread:
            Try
                owner.CallOnUIThread(Sub() actionInTask())
                If bShowAnimation Then owner.CallOnUIThread(Sub() StopAnimation())
            Catch
                If bShowAnimation Then owner.CallOnUIThread(Sub() StopAnimation())
                Throw
            End Try
        Else
            'task executing on a separate thread to avoid blocking the UI thread: 
            Try
                ' Starting and stopping the indicator go through CallOnUIThread, while only the
                ' action itself runs on the thread pool through Task.Run.
                If bShowAnimation Then owner.CallOnUIThread(Sub() StartAnimation(owner))
                'Create Task to Execute Long Running Operation on the separate thread:
                Await Task.Run(actionInTask)
                If bShowAnimation Then owner.CallOnUIThread(Sub() StopAnimation())
            Catch
                ' With bShowAnimation True a failed action still stops the indicator, and the bare
                ' Throw rethrows the original exception with its stack trace.
                If bShowAnimation Then owner.CallOnUIThread(Sub() StopAnimation())
                Throw
            End Try
        End If

    End Function
    ''' <summary>
    ''' Same sequence as Execute's UI-thread path, but it also starts the indicator, always shows
    ''' it, and does not check its arguments for Nothing.
    ''' </summary>
    Sub LongOperationOnUI(Action As Action, control As Control)
        Try
            control.CallOnUIThread(Sub() StartAnimation(control)) 'show animation in the UI thread
            control.CallOnUIThread(Sub() Action()) 'long operation on the UI thread
            control.CallOnUIThread(Sub() StopAnimation()) 'hide animation in the UI thread
        Catch
            control.CallOnUIThread(Sub() StopAnimation()) 'hide animation in the UI thread
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' Always uses the Ring style on this instance's TransitionManager; the Line, Bar and other
    ''' styles are reachable only by calling StartAnimator directly.
    ''' </summary>
    Public Sub StartAnimation(control As Control, Caption As String, Description As String)
        StartAnimator(control, TransitionManager, WaitingAnimatorType.Ring, Caption, Description)
    End Sub
    Public Sub StartAnimation(control As Control, Caption As String)
        ' The random message becomes the description after WordWrap with 30, while Caption is
        ' passed on unchanged; Messages.Count is the LINQ count over the array.
        Dim WaitTitle As String = Messages(RandomNumberGeneretor.Next(0, Messages.Count - 1))
        StartAnimation(control, Caption, WaitTitle.WordWrap(30))
    End Sub

    ''' <summary>
    ''' For example StartAnimation(grid) ends in StartAnimator(grid, TransitionManager, Ring,
    ''' "Working on it.", one wrapped message from Messages).
    ''' </summary>
    Public Sub StartAnimation(control As Control)
        StartAnimation(control, "Working on it.")
    End Sub
    ''' <summary>
    ''' The transitionManager argument may differ from this instance's own, but StopAnimation stops
    ''' only the own TransitionManager, so an indicator started on another manager has to be stopped
    ''' through that manager.
    ''' </summary>
    Public Sub StartAnimator(control As Control, transitionManager As DevExpress.Utils.Animation.TransitionManager, AnimationType As DevExpress.Utils.Animation.WaitingAnimatorType, Caption As String, Description As String)

        Dim tempcontrol As New Control
        ' With no control, the indicator is started on a new Form that is disposed right after the
        ' call, and any error from Dispose is ignored.
        If control Is Nothing Then
            tempcontrol = New Form
        Else
            tempcontrol = control
        End If

        ' Line, Ring and Bar each get their own property type centered with MiddleCenter; any
        ' other type falls back to the base WaitingIndicatorProperties, which sets no alignment
        ' here.
        Select Case AnimationType
            Case WaitingAnimatorType.Line
                transitionManager.StartWaitingIndicator(tempcontrol, New LineWaitingIndicatorProperties() With {
                    .ContentAlignment = ContentAlignment.MiddleCenter,
                    .Caption = Caption,
                    .Description = Description
                })
            Case WaitingAnimatorType.Ring
                transitionManager.StartWaitingIndicator(tempcontrol, New RingWaitingIndicatorProperties() With {
                    .ContentAlignment = ContentAlignment.MiddleCenter,
                    .Caption = Caption,
                    .Description = Description
                })
            Case WaitingAnimatorType.Bar
                transitionManager.StartWaitingIndicator(tempcontrol, New BarWaitingIndicatorProperties() With {
                    .ContentAlignment = ContentAlignment.MiddleCenter,
                    .Caption = Caption,
                    .Description = Description
                })
            Case Else
                transitionManager.StartWaitingIndicator(tempcontrol, New WaitingIndicatorProperties() With {.Caption = Caption, .Description = Description})
        End Select

        If control Is Nothing Then
            Try
                tempcontrol.Dispose()
            Catch ex As Exception

            End Try
        End If

    End Sub
    ''' <summary>
    ''' Takes no control argument, so it acts on this instance's TransitionManager rather than on a
    ''' particular control; with the shared Current instance every caller reaches the same manager.
    ''' </summary>
    Public Sub StopAnimation()
        TransitionManager.StopWaitingIndicator()
    End Sub
    ''' <summary>
    ''' Pool for the random descriptions chosen in StartAnimation(control, Caption); it is shared by
    ''' all instances, entries are plain text, and some lines appear more than once.
    ''' </summary>
    Shared ReadOnly Property Messages As String() = {
            "Buy a license or two. We need to eat!",
            "Fun fact: Free software is paid by someone else",
            "Sing a song. Be loud.",
            "Reticulating splines...",
            "Generating witty dialog...",
            "Swapping time and space...",
            "Spinning violently around the y-axis...",
            "Tokenizing real life...",
            "Bending the spoon...",
            "Filtering morale...",
            "Don't think of purple hippos...",
            "We need a new fuse...",
            "Have a good day.",
            "Upgrading Windows, your PC will restart several times. Sit back and relax. No, I'm just kidding, be intense ;)",
            "640K ought to be enough for anybody",
            "The architects are still drafting",
            "The bits are breeding",
            "We're building the buildings as fast as we can",
            "Would you prefer chicken, steak, or tofu?",
            "(Pay no attention to the man behind the curtain)",
            "...and enjoy the elevator music...",
            "Please wait while the little elves draw your map",
            "Don't worry - a few bits tried to escape, but we caught them",
            "Would you like fries with that?",
            "Checking the gravitational constant in your locale...",
            "Go ahead -- hold your breath!",
            "...at least you're not on hold...",
            "Hum something loud while others stare",
            "You're not in Kansas any more",
            "The PC is powered by a lemon and two electrodes.",
            "Please wait while a larger software vendor in Seattle takes over the world",
            "We're testing your patience",
            "As if you had any other choice",
            "Follow the white rabbit",
            "Why don't you order a sandwich?",
            "While the satellite moves into position",
            "Keep calm and DotNet install",
            "The bits are flowing slowly today",
            "Dig on the 'X' for buried treasure... ARRR!",
            "It's still faster than you could draw it",
            "The last time I tried this the monkey didn't survive. Let's hope it works better this time.",
            "I should have had a V8 this morning.",
            "My other loading screen is much faster.",
            "Testing on Timmy... We're going to need another Timmy.",
            "Reconfoobling energymotron...",
            "(Insert quarter)",
            "Are we there yet?",
            "Have you lost weight?",
            "Just count to 10",
            "Why so serious?",
            "It's not you. It's me.",
            "Counting backwards from Infinity",
            "Don't panic...",
            "Do not run! We are your friends!",
            "Do you come here often?",
            "Warning: Don't set yourself on fire.",
            "We're making you a cookie.",
            "Creating time-loop inversion field",
            "Spinning the wheel of fortune...",
            "Loading the enchanted bunny...",
            "Computing chance of success",
            "Looking for exact change",
            "All your web browser are belong to us",
            "All I really need is a kilobit.",
            "I feel like I'm supposed to be loading something. . .",
            "What do you call 8 Hobbits? A Hobbyte.",
            "Should have used a compiled language...",
            "Is this Windows?",
            "Adjusting flux capacitor...",
            "Please wait until the sloth starts moving.",
            "Don't break your screen yet!",
            "I swear it's almost done.",
            "Let's take a mindfulness minute...",
            "Unicorns are at the end of this road, I promise.",
            "Listening for the sound of one hand clapping...",
            "Keeping all the 1's and removing all the 0's...",
            "Putting the icing on the cake. The cake is not a lie...",
            "Cleaning off the cobwebs...",
            "Making sure all the i's have dots...",
            "We are not liable for any broken screens as a result of waiting.",
            "We need more dilithium crystals",
            "Where did all the internyets go",
            "Connecting Neurotoxin Storage Tank...",
            "Granting wishes...",
            "Time flies when you’re having fun.",
            "Get some coffee and come back in ten minutes..",
            "Spinning the hamster…",
            "99 bottles of beer on the wall..",
            "Stay awhile and listen..",
            "Be careful not to step in the git-gui",
            "You shall not pass! yet..",
            "Load it and they will come",
            "Convincing AI not to turn evil..",
            "There is no spoon. Because we are not done loading it",
            "Your left thumb points to the right and your right thumb points to the left.",
            "How did you get here?",
            "Wait, do you smell something burning?",
            "Computing the secret to life, the universe, and everything.",
            "When nothing is going right, go left!!...",
            "I love my job only when I'm on vacation...",
            "I'm not lazy, I'm just relaxed!!",
            "Why are they called apartments if they are all stuck together?",
            "Life is Short – Talk Fast!!!!",
            "Optimism – is a lack of information.....",
            "Save water and shower together",
            "Whenever I find the key to success, someone changes the lock.",
            "I’ve got problem for your solution…..",
            "Where there’s a will, there’s a relative.",
            "Adults are just kids with money.",
            "I think I am, therefore, I am. I think.",
            "A kiss is like a fight, with mouths.",
            "I am free of all prejudices. I hate everyone equally.",
            "git happens",
            "May the forks be with you",
            "A commit a day keeps the mobs away",
            "This is not a joke, it's a commit.",
            "Constructing additional pylons...",
            "We are not liable for any broken screens as a result of waiting.",
            "Hello IT, have you tried turning it off and on again?",
            "If you type Google into Google you can break the Internyet",
            "Well, this is embarrassing.",
            "What is the airspeed velocity of an unladen swallow?",
            "Hello, IT... Have you tried forcing an unexpected reboot?",
            "They just toss us away like yesterday's jam.",
            "They're fairly regular, the beatings, yes. I'd say we're on a bi-weekly beating.",
            "The Elders of the Internet would never stand for it.",
            "Space is invisible mind dust, and stars are but wishes.",
            "Didn't know paint dried so quickly.",
            "Everything sounds the same",
            "I'm going to walk the dog",
            "I didn't choose the engineering life. The engineering life chose me.",
            "Dividing by zero...",
            "Spawn more Overlord!",
            "If I’m not back in five minutes, just wait longer.",
            "We’re going to need a bigger boat.",
            "Chuck N. never git push. The repo pulls before.",
            "Web developers do it with <style>",
            "I need to git pull --my-life-together",
            ".Net developers never RIP. They just get Garbage Collected.",
            "Cracking military-grade encryption...",
            "Simulating traveling salesman...",
            "Proving P=NP...",
            "Entangling superstrings...",
            "Twiddling thumbs...",
            "Searching for plot device...",
            "Trying to sort in O(n)...",
            "Laughing at your pictures-i mean, loading...",
            "Looking for sense of humor, please hold on.",
            "Please wait while the intern refills his coffee.",
            "A different error message? Finally, some progress!",
            "Hold on while we wrap up our git together...sorry",
            "Please hold on as we reheat our coffee",
            "Kindly hold on as we convert this bug to a feature...",
            "Kindly hold on as our intern quits vim...",
            "Winter is coming...",
            "Switching to the latest framework...",
            "Distracted by cat gifs",
            "Finding someone to hold my beer",
            "BRB, working on my side project",
            "TODO: Insert witty loading message",
            "Let's hope it's worth the wait",
            "Aw, snap! Not..",
            "Ordering 1s and 0s...",
            "Whatever you do, don't look behind you...",
            "Please wait... Consulting the manual...",
            "Loading funny message...",
            "Feel free to spin in your chair",
            "What the what?",
            "format C: .... Naaaaah ;)",
            "What's under there?",
            "Bored of slow loading spinner, buy more RAM!",
            "Help, I'm trapped in a loader!",
            "What is the difference btwn a hippo and a zippo? One is really heavy, the other is a little lighter",
            "Chuck Norris doesn’t wear a watch. HE decides what time it is.",
            "Mining some b-coins ;)",
            "Downloading more RAM..",
            "Updating to Windows ME...",
            "Hiding all ;'s in your code",
            "Alt-F4 speeds things up.",
            "Initializing the initializer...",
            "When was the last time you dusted around here?",
            "Optimizing the optimizer...",
            "Last call for the data bus! All aboard!",
            "Running swag sticker detection...",
            "When nothing is going right, go left!",
            "Never let a computer know you're in a hurry.",
            "A computer will do what you tell it to do, but that may be much different from what you had in mind.",
            "Unix is user-friendly. It's just very selective about who its friends are.",
            "Shoveling coal into the server",
            "Pushing pixels...",
            "How about this weather, eh?",
            "Building a wall...",
            "Everything in this universe is either a potato or not a potato",
            "The severity of your issue is always lower than you expected.",
            "Updating Updater...",
            "Debugging Debugger...",
            "Reading Terms and Conditions for you.",
            "Digested cookies being baked again.",
            "Live long and prosper.",
            "There is no cow level, but there's a goat one!",
            "Running with scissors...",
            "You may call me Steve.",
            "You seem like a nice person...",
            "Coffee at my place, tomorrow at 10A.M. - don't be late!",
            "Work, work...",
            "Patience! This is difficult, you know...",
            "Discovering new ways of making you wait...",
            "Your time is very important to us. Please wait while we ignore you...",
            "Time flies like an arrow; fruit flies like a banana",
            "Two men walked into a bar; the third ducked...",
            "Sooooo... Have you seen my vacation photos yet?",
            "Sorry we are busy catching em' all, we're done soon",
            "TODO: Insert elevator music",
            "Still faster than Windows update"
             }
End Class
