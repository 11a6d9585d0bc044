namespace PsrApi.Data.Enums
{
    /// <summary>
    /// Kind of a field in a container; it travels as its number, so the order is part of the protocol.
    /// </summary>
    public enum PsrContainerItemType
    {
        Text,
        Username,
        Password
    }
}
