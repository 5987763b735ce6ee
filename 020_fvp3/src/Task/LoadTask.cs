/**
 * A LoadTask is an abstract class that is used in tandem with LoadTaskForm
 * to perform tasks in a background thread, and preventing the user from interacting
 * with the app until complete (with the option to cancel the task).
 * 
 * A LoadTask is expected to have a convert-style job.
 */

using System;

namespace fvp3.Task
{
    /// <summary>
    /// Just an abstract class for a task, provides the structure used
    /// to run some task for "another" window (since things are opened separately)
    /// </summary>
    public abstract class LoadTask
    {
        /// <summary>
        /// The meaning of args is set by each subclass. The PDF tasks read [0] as the output
        /// directory and [1] as a FileType, while the stencils task reads only [0].
        /// </summary>
        protected string inputPath;
        protected string error;
        protected Object[] args;
        /// <summary>
        /// cancel is written from the UI thread and read by Execute on the worker thread. It stops
        /// work only where a subclass polls it.
        /// </summary>
        protected bool cancel;

        /// <summary>
        /// Interface to describe some task that will run in a non-blocking thread.
        /// The task will be a one-off, where Execute() should only be called once.
        /// </summary>
        /// <returns>True if the task completes successfully, false otherwise, and check GetError()</returns>
        public abstract bool Execute();

        /// <summary>
        /// Set the fields for a load task. The constructor cannot throw exceptions, and so the
        /// Execute() function should be called after the constructor and should initiate all of the
        /// actual processing. Even if the implementation can throw exceptions, they should all be
        /// handled inside Execute() and return false, or set the exception error text in SetError().
        /// </summary> 
        /// <param name="inputPath">abspath to file being loaded</param>
        /// <param name="args">
        /// PDF = outputDir
        /// VisioStencils = outputDir
        /// </param>
        public LoadTask(string inputPath, Object[] args)
        {
            this.inputPath = inputPath;
            this.args = args;
            // GetError returns an empty string until SetError is called.
            this.error = "";
            this.cancel = false;
        }

        /// <summary>
        /// This only sets the flag and interrupts nothing itself.
        /// </summary>
        public void Cancel()
        {
            this.cancel = true;
        }

        /// <summary>
        /// Protected member to set the error result.
        /// </summary>
        /// <param name="error"></param>
        protected void SetError(string error)
        {
            this.error = error;
        }

        /// <summary>
        /// Get the error description of the task, this message should be human readable.
        /// Returns an empty string if no errors in the task.
        /// </summary>
        /// <returns>String error message</returns>
        public string GetError()
        {
            return this.error;
        }
    }
}
