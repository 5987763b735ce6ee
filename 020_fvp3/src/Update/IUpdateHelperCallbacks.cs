/*
 * Callback invoked with the result data once an update check finishes.
 */
namespace fvp3.Update
{
    public interface IUpdateHelperCallbacks
    {
        void UpdateCheckComplete(UpdateData updateData);
    }
}
