using System;
using System.Collections.Generic;
using System.Net.Http;
using System.Threading.Tasks;
using PsrApi.Data;
using PsrApi.Data.Enums;
using PsrApi.Internals;

namespace PsrApi.Managers
{
    public class ContainerManager
    {
        private readonly PsrConnection connection;

        internal ContainerManager(PsrConnection connection)
        {
            this.connection = connection;
        }

        /// <summary>
        /// The filter for all containers of the type; the server keeps no stored filters, so
        /// <paramref name="defaultFilter"/> selects the same one.
        /// </summary>
        public Task<PsrContainerListFilter> GetContainerListFilter(PsrContainerType containerType, bool defaultFilter)
        {
            return Task.FromResult(new PsrContainerListFilter { ContainerType = containerType });
        }

        public async Task<IEnumerable<PsrContainer>> GetContainerList(PsrContainerType containerType, PsrContainerListFilter filter)
        {
            string json = await connection.Send(HttpMethod.Get, "containers?type=" + containerType, null).ConfigureAwait(false);
            return PsrConnection.FromJson<List<PsrContainer>>(json);
        }

        public async Task<PsrContainer> GetContainer(Guid id)
        {
            string json = await connection.Send(HttpMethod.Get, "containers/" + id.ToString("D"), null).ConfigureAwait(false);
            return PsrConnection.FromJson<PsrContainer>(json);
        }

        /// <summary>
        /// Password values arrive encrypted for the session; the server returns the clear text.
        /// </summary>
        public async Task<string> DecryptContainerItem(PsrContainerItem item)
        {
            string json = await connection.Send(HttpMethod.Post, "decrypt", item).ConfigureAwait(false);
            return PsrConnection.FromJson<PsrContainerItem>(json).Value;
        }
    }
}
