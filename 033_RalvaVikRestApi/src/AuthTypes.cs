namespace RalvaVik.RestApi.Enums
{
    /// <summary>How the REST client authenticates its calls.</summary>
    public enum AuthTypes
    {
        NotSpecified,
        Basic,
        Bearer,
        CustomHeader,
        OAuth,
        BoonAmber
    }
}
