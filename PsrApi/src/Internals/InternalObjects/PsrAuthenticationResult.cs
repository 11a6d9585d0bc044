/*
 * Defines three internal authentication outcomes: failure, success, or more client data required.
 */
namespace PsrApi.Internals.InternalObjects
{
    internal enum PsrAuthenticationResult
    {
        Failure,
        Success,
        MoreClientDataRequired
    }
}
