namespace PsrApi.Data.Enums
{
    /// <summary>
    /// Kind of container kept by the server; it travels by name in the request.
    /// </summary>
    public enum PsrContainerType
    {
        Password
    }
}
