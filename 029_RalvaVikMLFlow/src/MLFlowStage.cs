/*
 * Groups four string constants for stage values: Production, Staging, SpecificVersion and
 * Archived.
 */
namespace RalvaVik.MLFlow
{
    class MLFlowStage
    {
        #region Public Constants

        public const string Production = "Production";
        public const string Staging = "Staging";
        public const string SpecificVersion = "SpecificVersion";
        public const string Archived = "Archived";

        #endregion
    }
}
