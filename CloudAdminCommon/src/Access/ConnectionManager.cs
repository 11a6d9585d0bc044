using System;
using System.Collections.Generic;
using CloudAdminAPI.Access;
using CloudAdminAPI.DataObjects;
using CloudAdminAPI.Interfaces;
using CloudAdminCommon.DataObjects;
using CloudAdminCommon.Helper;
using CloudAdminCommon.Interfaces;

namespace CloudAdminCommon.Access
{
    /// <summary>
    /// Opens connections in tabs of the connection panel (the main window) and keeps the list of
    /// open tabs: a tab leaves the list when it closes. The overview window, when there is one,
    /// gets a tile per open tab.
    /// </summary>
    public class ConnectionManager
    {
        /// <summary>The fixed root folders (their ids are fixed in every environment's data).</summary>
        public static readonly Guid ID_CREDENTIALS_ROOT = new Guid("16C28A47-16AD-42B9-85BA-9DE886E1A1C9");
        public static readonly Guid ID_CONNECTIONS_ROOT = new Guid("A49EC8A7-829D-4F7B-93CC-45212E2C2A0C");
        public static readonly Guid ID_APPLICATIONS_ROOT = new Guid("547F8066-BB00-45C0-85B7-98B4F73B9477");
        public static readonly Guid ID_FAVORITES_ROOT = new Guid("DD8F83D8-5F59-4F4D-A164-71D47FD8ABF2");
        public static readonly List<Guid> RootItems = new List<Guid> { ID_CREDENTIALS_ROOT, ID_CONNECTIONS_ROOT, ID_APPLICATIONS_ROOT, ID_FAVORITES_ROOT };

        /// <summary>The item ids of connections that have no stored item: quick connects, the program's pages, help pages.</summary>
        public static readonly Guid ID_FOR_QUICKCONNECT = new Guid("E1A7F3C2-5B6D-4E8F-9A0B-1C2D3E4F5A61");
        public static readonly Guid ID_FOR_INTERNAL_WEBLINKS = new Guid("E1A7F3C2-5B6D-4E8F-9A0B-1C2D3E4F5A62");
        public static readonly Guid ID_FOR_INTERNAL_HELPLINKS = new Guid("E1A7F3C2-5B6D-4E8F-9A0B-1C2D3E4F5A63");

        /// <summary>Command line: tabs are closed, not only disconnected, when all connections end.</summary>
        public static bool DisposeRdpConnections { get; set; }
        /// <summary>Command line: disconnecting all does not wait for each client.</summary>
        public static bool DisconnectInOwnThread { get; set; }

        private readonly List<IConnectionDocument> m_Documents = new List<IConnectionDocument>();
        private readonly List<KeyValuePair<IConnectionDocument, ConnectionParameter>> m_Delayed = new List<KeyValuePair<IConnectionDocument, ConnectionParameter>>();
        private IConnectionPanel m_ConnectionPanel;
        private IOverviewDocument m_Overview;

        public void Initialize(IConnectionPanel connectionPanel)
        {
            m_ConnectionPanel = connectionPanel;
        }

        public IConnectionPanel ConnectionPanel
        {
            get { return m_ConnectionPanel; }
        }

        /// <summary>The open tabs.</summary>
        public List<IConnectionDocument> ConnectionDocuments
        {
            get { return new List<IConnectionDocument>(m_Documents); }
        }

        /// <summary>Connects the stored connection item.</summary>
        public bool Connect(Guid itemId)
        {
            IConnectionDocument document;
            return Connect(new ConnectionParameter(itemId), out document);
        }

        public bool Connect(ConnectionParameter connectionParams)
        {
            IConnectionDocument document;
            return Connect(connectionParams, out document);
        }

        /// <summary>Connects the item with the options of a restored tab (credentials, screen, place, protocol, tab id).</summary>
        public bool Connect(Guid itemId, ConnectionOptions options, ref IConnectionDocument document)
        {
            ConnectionParameter parameter = new ConnectionParameter(itemId);
            if (options != null)
            {
                if (options.SetCreds)
                {
                    parameter.ConnectionCredentialsProperties = new AssignedCredentialsProperties { CredentialsId = options.CredentialsId };
                    parameter.CredentialsParameter = options.CredentialsId == Guid.Empty ? null : StandardItemHelper.GetCredentials(options.CredentialsId);
                }
                if (options.SetMonitor)
                    parameter.MonitorId = options.Monitor;
                if (options.SetPlace)
                    parameter.ConnPlace = options.Place;
                if (options.SetProtocol)
                    parameter.Protocol = options.Protocol;
                parameter.TabId = options.TabId;
                parameter.DoNotSetLocation = options.DoNotSetLocation;
            }
            bool result = Connect(parameter, out document, options != null && options.DelayConnect);
            if (options != null && options.StartPseudoConnApp)
                ExtAppManagerAccessor.ExtAppManager.Start(options.ExtAppId, options.CredentialsId, false);
            return result;
        }

        /// <summary>
        /// Opens a tab for the connection and connects it; the document is the new tab (null when
        /// no tab could be opened, which is reported as an error message).
        /// </summary>
        public bool Connect(ConnectionParameter connectionParams, out IConnectionDocument document)
        {
            return Connect(connectionParams, out document, false);
        }

        private bool Connect(ConnectionParameter connectionParams, out IConnectionDocument document, bool delayConnect)
        {
            document = null;
            if (connectionParams.ConnectionProperties == null)
                connectionParams.ConnectionProperties = new ConnectionProperties();
            if (connectionParams.DisplayProperties == null)
                connectionParams.DisplayProperties = new DisplayProperties();
            if (connectionParams.Properties == null)
                connectionParams.Properties = new List<object>();
            // The protocol may be given on the parameter or only with the connection's properties.
            if (connectionParams.Protocol == ConnectionProtocols.RDP)
                connectionParams.Protocol = connectionParams.ConnectionProperties.Protocol;

            if (m_ConnectionPanel == null)
            {
                Report(connectionParams, "No window is there to show the connection.", null);
                return false;
            }
            try
            {
                document = m_ConnectionPanel.AddNewConnectionDocument(connectionParams);
            }
            catch (Exception ex)
            {
                Report(connectionParams, ex.Message, ex);
                return false;
            }
            if (document == null)
                return false;

            document.Title = connectionParams.BaseItem.Text;
            if (connectionParams.CredentialsParameter != null && connectionParams.CredentialsParameter.CredentialsProperties != null)
                document.UserName = connectionParams.CredentialsParameter.CredentialsProperties.Username;
            document.DocumentClosing += DocumentClosing;
            document.DocumentRefreshThumbnail += DocumentRefreshThumbnail;
            m_Documents.Add(document);
            if (m_Overview != null)
                m_Overview.AddConnectionDocument(document);

            if (!IsInternal(connectionParams.BaseItem.ItemId))
                DataAccessor.AddConnectionHistoryItem(connectionParams);
            if (delayConnect)
            {
                m_Delayed.Add(new KeyValuePair<IConnectionDocument, ConnectionParameter>(document, connectionParams));
                return true;
            }
            return document.Connect(connectionParams);
        }

        /// <summary>Connects the tabs that were opened with DelayConnect.</summary>
        public void StartDelayedConnections()
        {
            List<KeyValuePair<IConnectionDocument, ConnectionParameter>> delayed = new List<KeyValuePair<IConnectionDocument, ConnectionParameter>>(m_Delayed);
            m_Delayed.Clear();
            foreach (KeyValuePair<IConnectionDocument, ConnectionParameter> entry in delayed)
            {
                if (m_Documents.Contains(entry.Key))
                    entry.Key.Connect(entry.Value);
            }
        }

        public void Disconnect(IConnectionDocument document)
        {
            if (document != null)
                document.Disconnect();
        }

        /// <summary>Connects the tab again, through the client's own reconnect when it has one.</summary>
        public void Reconnect(IConnectionDocument document)
        {
            if (document == null)
                return;
            IClientControlReconnect reconnect = document.ClientControl as IClientControlReconnect;
            if (reconnect != null)
            {
                reconnect.Reconnect();
                return;
            }
            document.Disconnect();
            document.Connect(document.ConnectionParameter);
        }

        /// <summary>Brings the first open tab of the item to the front.</summary>
        public void Select(Guid itemId)
        {
            List<IConnectionDocument> documents = GetOpenedConnections(itemId);
            if (documents.Count > 0)
                documents[0].SelectDocument();
        }

        /// <summary>The open tabs of the item.</summary>
        public List<IConnectionDocument> GetOpenedConnections(Guid itemId)
        {
            return m_Documents.FindAll(cp => cp.ConnectionParameter != null && cp.ConnectionParameter.BaseItem.ItemId == itemId);
        }

        /// <summary>Whether a tab is open; withoutInternalPages leaves the program's and help pages out.</summary>
        public bool HasOpenedConnection(bool withoutInternalPages)
        {
            return m_Documents.Exists(cp => !withoutInternalPages || cp.ConnectionParameter == null ||
                (cp.ConnectionParameter.BaseItem.ItemId != ID_FOR_INTERNAL_WEBLINKS && cp.ConnectionParameter.BaseItem.ItemId != ID_FOR_INTERNAL_HELPLINKS));
        }

        /// <summary>The open tabs of stored items, as kept for reopening them at the next start.</summary>
        public List<ConnStateParams> GetRestoreConnectionOptions()
        {
            List<ConnStateParams> result = new List<ConnStateParams>();
            foreach (IConnectionDocument document in m_Documents)
            {
                ConnectionParameter parameter = document.ConnectionParameter;
                if (parameter == null || IsInternal(parameter.BaseItem.ItemId) || parameter.BaseItem.ItemId == Guid.Empty)
                    continue;
                result.Add(new ConnStateParams
                {
                    ItemId = parameter.BaseItem.ItemId,
                    TabId = document.DockControl == null ? Guid.Empty : document.DockControl.Guid,
                    CredId = parameter.ConnectionCredentialsProperties == null ? Guid.Empty : parameter.ConnectionCredentialsProperties.CredentialsId,
                    Monitor = parameter.MonitorId,
                    Place = parameter.ConnPlace,
                    Protocol = parameter.Protocol
                });
            }
            return result;
        }

        /// <summary>Disconnects every tab; closeDocuments (or DisposeRdpConnections) also closes them.</summary>
        public void DisconnectAll(bool closeDocuments)
        {
            foreach (IConnectionDocument document in ConnectionDocuments)
            {
                try
                {
                    if (DisconnectInOwnThread && document.DockControl != null && document.DockControl.IsHandleCreated)
                        document.DockControl.BeginInvoke(new Action(document.Disconnect));
                    else
                        document.Disconnect();
                    if (closeDocuments || DisposeRdpConnections)
                        document.CloseDocument();
                }
                catch (Exception ex)
                {
                    TraceWriter.WriteLine("ConnectionManager.DisconnectAll: " + ex.Message);
                }
            }
        }

        /// <summary>The overview window shows a tile of each open tab, now and later.</summary>
        public void InitOverviewDocument(IOverviewDocument overview)
        {
            m_Overview = overview;
            if (overview == null)
                return;
            foreach (IConnectionDocument document in m_Documents)
                overview.AddConnectionDocument(document);
        }

        private void DocumentClosing(IConnectionDocument document)
        {
            m_Documents.Remove(document);
            m_Delayed.RemoveAll(cp => cp.Key == document);
            if (m_Overview != null)
                m_Overview.RemoveConnectionDocument(document);
        }

        private void DocumentRefreshThumbnail(IConnectionDocument document)
        {
            if (m_Overview != null)
                m_Overview.RefreshThumbnail(document);
        }

        private static bool IsInternal(Guid itemId)
        {
            return itemId == ID_FOR_INTERNAL_WEBLINKS || itemId == ID_FOR_INTERNAL_HELPLINKS;
        }

        private static void Report(ConnectionParameter connectionParams, string text, Exception ex)
        {
            if (MessagesAccessor.Messages != null)
                MessagesAccessor.Messages.AddMessage(null, MessageTypes.Error, connectionParams.BaseItem.Text + ": " + text, ex);
        }
    }

    public static class ConnectionManagerAccessor
    {
        public static ConnectionManager ConnectionManager { get; } = new ConnectionManager();
    }
}
