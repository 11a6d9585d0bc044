/*
 * Selects containers for listing by their container type.
 */
using PsrApi.Data.Enums;

namespace PsrApi.Data
{
    public class PsrContainerListFilter
    {
        public PsrContainerType ContainerType { get; set; }
    }
}
