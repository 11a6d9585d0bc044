/*
 * Imports one remote desktop connection file as a new connection item under a given parent item.
 * ReadFile reads the file line by line, splits each line into a lower-cased key and a value, and
 * hands known keys to one of the private Set helpers, each of which writes into a single property
 * object. Six of those objects start from the default connection's properties, so settings the
 * file does not mention keep the defaults. After the last line, the item is stored only if a
 * destination was found, and each property group is then serialized to XML and saved according to
 * the usage chosen in the import options. Every helper swallows all exceptions, so a value that
 * fails to convert leaves just that one setting unchanged.
 */
using System;
using System.IO;
using System.Collections.Generic;
using CloudAdminAPI.BaseIds;
using CloudAdminAPI.DataObjects;
using CloudAdminCommon.DataObjects;
using CloudAdminCommon.Access;
using CommonHelper.Helper;
using CloudAdminCommon.Helper;
using PlugInRDP.DataObjects;
using PlugInRDP.RDPControl;

namespace PlugInRDP.Helper {
    /// <summary>
    /// Holds no fields, so one instance can run ReadFile for several files in turn; all state lives
    /// in locals of a single ReadFile call.
    /// </summary>
    public class ReadRdpFile {
        /// <summary>
        /// Returns true only when the file exists and a destination was parsed; messages for
        /// ignored keys and a missing destination are appended to errors, each on its own line
        /// after any text already there. A missing file returns false and leaves errors untouched.
        /// </summary>
        public bool ReadFile(string filename, Guid parentId, ref string errors, object options) {
            bool result;
            // A missing file is reported only through the false result, with no text added to
            // errors.
            if (!File.Exists(filename)) {
                result = false;
            } else {
                // The options object must be an ImportOptionsRdp; any other type makes this cast
                // throw before the file is read.
                ImportOptionsRdp importOptionsRdp = (ImportOptionsRdp)options;
                // The new item gets a fresh id every call, so importing the same file twice
                // creates two separate connection items.
                BaseItem childs = new BaseItem();
                childs.ItemId = Guid.NewGuid();
                childs.ImageId = ImageIds.Connection;
                childs.NodeTypeId = NodeTypeIds.Connection;
                childs.ParentItemId = parentId;
                // These three objects start empty rather than from the defaults, so display
                // settings not in the file are not taken from the default connection.
                ConnectionProperties connProp = new ConnectionProperties();
                DisplayProperties dispProp = new DisplayProperties();
                CredentialsProperties credProp = new CredentialsProperties();
                // The default connection supplies the starting values for the credential
                // assignment and the five RDP groups below, so a file that names only a host still
                // yields complete property sets.
                ConnectionParameter defaultValues = new ConnectionParameter(DataAccessor.ID_DEFAULT_CONNECTION);
                AssignedCredentialsProperties credAssProp = (AssignedCredentialsProperties)PropertiesHelper.GetPropertyObjectFromList(defaultValues.Properties, typeof(AssignedCredentialsProperties));
                RDPConnectionProperties rdpConProp = (RDPConnectionProperties)PropertiesHelper.GetPropertyObjectFromList(defaultValues.Properties, typeof(RDPConnectionProperties));
                RDPLocalResourcesProperties rdpResProp = (RDPLocalResourcesProperties)PropertiesHelper.GetPropertyObjectFromList(defaultValues.Properties, typeof(RDPLocalResourcesProperties));
                RDPExperienceProperties rdpExpProp = (RDPExperienceProperties)PropertiesHelper.GetPropertyObjectFromList(defaultValues.Properties, typeof(RDPExperienceProperties));
                RDPGatewayProperties rdpGtwProp = (RDPGatewayProperties)PropertiesHelper.GetPropertyObjectFromList(defaultValues.Properties, typeof(RDPGatewayProperties));
                RDPStartProgramProperties rdpStartProg = (RDPStartProgramProperties)PropertiesHelper.GetPropertyObjectFromList(defaultValues.Properties, typeof(RDPStartProgramProperties));
                // Lines are handled in file order, and a key that appears twice is set twice, so
                // the later line's value is the one kept.
                foreach (string sLine in File.ReadLines(filename)) {
                    // The key is the text before the first colon, lower-cased, and the value is
                    // the text after the second colon, so the type marker in between is dropped. For
                    // example, "Full Address:s:host" gives key "full address" and value "host".
                    // Lines without a colon are skipped.
                    if (sLine.IndexOf(":") < 0) {
                        continue;
                    }
                    // Lower-casing makes keys match the switch below no matter how they are
                    // capitalised in the file.
                    string firstVar = sLine.Substring(0, sLine.IndexOf(":")).ToLower();
                    // A line with only one colon, such as "abc:def", has no second colon, so the
                    // value falls back to the text after the first colon, here "def".
                    int sepIndex = sLine.IndexOf(":", sLine.IndexOf(":") + 1);
                    // Only the first two colons are used as separators, so a value that itself
                    // contains colons, such as a drive list "C:\;D:\", stays whole.
                    string lastVar = sLine.Substring((sepIndex < 0 ? sLine.IndexOf(":") : sepIndex) + 1);
                    // Keys fall into three sets: those routed to a helper, those listed but
                    // skipped with a bare break so they raise no message, and all others, which
                    // reach the default branch and add a message to errors.
                    switch (firstVar) {
                        case "username":
                            this.SetAssignedCredsProperties(firstVar, lastVar, credAssProp);
                            break;
                        case "prompt for credentials":
                            this.SetCredentialsProperties(firstVar, lastVar, credProp);
                            break;
                        case "keyboardhook":
                            this.SetRdpLocalResourcesProperty(firstVar, lastVar, rdpResProp);
                            break;
                        // Recognised keys with nothing to store; listing them here keeps them out
                        // of the ignored-field messages.
                        case "promptcredentialonce":
                            break;
                        case "connection type":
                            break;
                        case "bitmapcachepersistenable":
                            this.SetRdpExperienceProperties(firstVar, lastVar, rdpExpProp);
                            break;
                        case "redirectprinters":
                        case "redirectcomports":
                        case "redirectsmartcards":
                        case "redirectclipboard":
                        case "drivestoredirect":
                        case "devicestoredirect":
                        case "camerastoredirect":
                        case "audiomode":
                        case "audiocapturemode":
                        case "videoplaybackmode":
                            this.SetRdpLocalResourcesProperty(firstVar, lastVar, rdpResProp);
                            break;
                        case "full address":
                            {
                                // The address is split on every colon so an appended port can be
                                // found. "full address:s:host:3390" gives four parts, so "host"
                                // becomes the destination and 3390 goes to the port; "full
                                // address:s:host" gives three parts and stores "host".
                                string[] msgs = sLine.Split(new char[] {
                                    ':'
                                });
                                // Any other part count, such as an address holding more colons,
                                // stores no destination, and the import then ends with "No
                                // destination found".
                                if (msgs.Length == 3) {
                                    this.SetConnectionProperties(firstVar, lastVar, connProp);
                                } else if (msgs.Length == 4) {
                                    // The port is sent under the "server port" key, so it takes
                                    // the same path as a separate server port line; whichever of
                                    // the two comes later in the file sets Port.
                                    this.SetConnectionProperties(firstVar, msgs[2], connProp);
                                    this.SetRdpConnectionProperty("server port", msgs[3], rdpConProp);
                                }
                                break;
                            }
                        case "redirectposdevices":
                            break;
                        case "server port":
                        case "enablecredsspsupport":
                        case "autoreconnection enabled":
                        case "authentication level":
                        case "load balancer info":
                        case "negotiate security layer":
                        case "connect to console":
                        case "administrative session":
                        case "compression":
                        case "use multimon":
                            this.SetRdpConnectionProperty(firstVar, lastVar, rdpConProp);
                            break;
                        case "use redirection server name":
                            break;
                        case "displayconnectionbar":
                            break;
                        case "redirectdirectx":
                        case "session bpp":
                        case "smart sizing":
                        case "allow desktop composition":
                        case "allow font smoothing":
                        // Of these keys, "disable cursor setting", "disable menu anims" and
                        // "networkautodetect" have no case in SetRdpExperienceProperties, so they
                        // are accepted without a message but change nothing.
                        case "bandwidthautodetect":
                        case "disable themes":
                        case "disable menu anims":
                        case "disable cursor setting":
                        case "disable full window drag":
                        case "disable wallpaper":
                        case "networkautodetect":
                            this.SetRdpExperienceProperties(firstVar, lastVar, rdpExpProp);
                            break;
                        case "enableworkspacereconnect":
                            break;
                        case "gatewayhostname":
                        case "rdgateway":
                        case "gatewayusagemethod":
                        case "gatewayprofileusagemethod":
                        case "gatewaycredentialssource":
                            this.SetRdpGatewayProperties(firstVar, lastVar, rdpGtwProp);
                            break;
                        case "gatewaybrokeringtype":
                        case "rdgiskdcproxy":
                        case "kdcproxyname":
                            break;
                        case "winposstr":
                        case "desktopwidth":
                        case "desktopheight":
                        case "screen mode id":
                            this.SetDisplayProperties(firstVar, lastVar, dispProp);
                            break;
                        case "alternate shell":
                        case "shell working directory":
                        case "remoteapplicationmode":
                        case "remoteapplicationprogram":
                            this.SetRdpStartProgramProperties(firstVar, lastVar, rdpStartProg);
                            break;
                        default:
                            // A newline is added only when errors already holds text, so the first
                            // message has no leading separator.
                            if (!string.IsNullOrEmpty(errors)) {
                                errors += "\r\n";
                            }
                            // An unknown key is only reported; the import still goes on and can
                            // succeed.
                            errors += "Field: '" + firstVar + "' not in parser list => will be ignored";
                            break;
                    }
                }
                // The destination is the one required field: without it nothing is stored and the
                // result is false, even if every other line parsed.
                if (string.IsNullOrEmpty(connProp.Destination)) {
                    if (!string.IsNullOrEmpty(errors)) {
                        errors += "\r\n";
                    }
                    errors += "No destination found";
                    result = false;
                } else {
                    // The item is named after its destination, so an address of "host" shows up as
                    // an item called "host".
                    childs.Text = connProp.Destination;
                    // Properties are written only after the item itself is stored, because each
                    // record points to the item through its ItemId. The result below is true
                    // whenever a destination was found, whether or not this call returned true.
                    if (DataAccessor.BaseItemSet(childs)) {
                        PropertiesItemData pid = null;
                        pid = new PropertiesItemData();
                        pid.ItemId = childs.ItemId;
                        pid.PropertiesId = NodeRolePropertyIds.ConnectionProperties;
                        // Connection properties are stored for every saved item, with no check of
                        // the import options and no user id set by SetPrivatePublicProps, unlike
                        // the groups that follow.
                        pid.XmlData = SerializerFunctions.GetXmlStringForObject(typeof(ConnectionProperties), connProp);
                        DataAccessor.PropertiesSet(pid);
                        // Each later group is saved only when its usage option is not NotUsed; the
                        // group's object is still filled during parsing either way, it just is not
                        // stored.
                        if (importOptionsRdp.Credentials != PropertiesUsageTypes.NotUsed) {
                            pid = new PropertiesItemData();
                            pid.ItemId = childs.ItemId;
                            pid.PropertiesId = NodeRolePropertyIds.CredAssignment;
                            pid.XmlData = SerializerFunctions.GetXmlStringForObject(typeof(AssignedCredentialsProperties), credAssProp);
                            // Sets who owns the record before it is saved, so the usage option
                            // decides whether all users or only the current user see these
                            // credentials.
                            this.SetPrivatePublicProps(pid, importOptionsRdp.Credentials);
                            DataAccessor.PropertiesSet(pid);
                        }
                        if (importOptionsRdp.Display != PropertiesUsageTypes.NotUsed) {
                            pid = new PropertiesItemData();
                            pid.ItemId = childs.ItemId;
                            pid.PropertiesId = NodeRolePropertyIds.BaseDisplay;
                            pid.XmlData = SerializerFunctions.GetXmlStringForObject(typeof(DisplayProperties), dispProp);
                            this.SetPrivatePublicProps(pid, importOptionsRdp.Display);
                            DataAccessor.PropertiesSet(pid);
                        }
                        if (importOptionsRdp.Connection != PropertiesUsageTypes.NotUsed) {
                            pid = new PropertiesItemData();
                            pid.ItemId = childs.ItemId;
                            pid.PropertiesId = NodeRolePropertyIds.RDP_Connection;
                            pid.XmlData = SerializerFunctions.GetXmlStringForObject(typeof(RDPConnectionProperties), rdpConProp);
                            this.SetPrivatePublicProps(pid, importOptionsRdp.Connection);
                            DataAccessor.PropertiesSet(pid);
                        }
                        if (importOptionsRdp.Experience != PropertiesUsageTypes.NotUsed) {
                            pid = new PropertiesItemData();
                            pid.ItemId = childs.ItemId;
                            pid.PropertiesId = NodeRolePropertyIds.RDP_Experience;
                            pid.XmlData = SerializerFunctions.GetXmlStringForObject(typeof(RDPExperienceProperties), rdpExpProp);
                            this.SetPrivatePublicProps(pid, importOptionsRdp.Experience);
                            DataAccessor.PropertiesSet(pid);
                        }
                        if (importOptionsRdp.Gateway != PropertiesUsageTypes.NotUsed) {
                            pid = new PropertiesItemData();
                            pid.ItemId = childs.ItemId;
                            pid.PropertiesId = NodeRolePropertyIds.RDP_Gateway;
                            pid.XmlData = SerializerFunctions.GetXmlStringForObject(typeof(RDPGatewayProperties), rdpGtwProp);
                            this.SetPrivatePublicProps(pid, importOptionsRdp.Gateway);
                            DataAccessor.PropertiesSet(pid);
                        }
                        if (importOptionsRdp.Programs != PropertiesUsageTypes.NotUsed) {
                            pid = new PropertiesItemData();
                            pid.ItemId = childs.ItemId;
                            pid.PropertiesId = NodeRolePropertyIds.RDP_Program;
                            pid.XmlData = SerializerFunctions.GetXmlStringForObject(typeof(RDPStartProgramProperties), rdpStartProg);
                            this.SetPrivatePublicProps(pid, importOptionsRdp.Programs);
                            DataAccessor.PropertiesSet(pid);
                        }
                        if (importOptionsRdp.Resources != PropertiesUsageTypes.NotUsed) {
                            pid = new PropertiesItemData();
                            pid.ItemId = childs.ItemId;
                            pid.PropertiesId = NodeRolePropertyIds.RDP_Resources;
                            pid.XmlData = SerializerFunctions.GetXmlStringForObject(typeof(RDPLocalResourcesProperties), rdpResProp);
                            this.SetPrivatePublicProps(pid, importOptionsRdp.Resources);
                            DataAccessor.PropertiesSet(pid);
                        }
                    }
                    // Reached whenever a destination was found, so true does not by itself mean
                    // every property record was stored.
                    result = true;
                }
            }
            return result;
        }

        /// <summary>
        /// Public usage stores an empty user id; any other usage stores the current
        /// DataAccessor.UserId, tying the record to the importing user.
        /// </summary>
        private void SetPrivatePublicProps(PropertiesItemData props, PropertiesUsageTypes usage) {
            if (usage == PropertiesUsageTypes.Public) {
                props.UserId = Guid.Empty;
            } else {
                props.UserId = DataAccessor.UserId;
            }
        }

        /// <summary>
        /// Takes a value that may hold both user and domain, lets the two CredSyncHelper calls
        /// split it, and stores the id of the user object found for that pair. If any call throws,
        /// CredentialsId keeps its default value.
        /// </summary>
        private void SetAssignedCredsProperties(string firstvar, string lastvar, AssignedCredentialsProperties props) {
            try {
                if (firstvar == "username") {
                    string username = CredSyncHelper.GetUsernameFromFieldUsername(lastvar);
                    string domain = CredSyncHelper.GetDomainFromFieldUsername(lastvar);
                    props.CredentialsId = CredSyncHelper.SearchUserObject(username, domain);
                }
            } catch (Exception) {
            }
        }

        private void SetCredentialsProperties(string firstvar, string lastvar, CredentialsProperties props) {
            try {
                if (firstvar == "promptforcredentials") {
                }
            } catch (Exception) {
            }
        }

        /// <summary>
        /// Stores the address text as it is, with no trimming or check of its form.
        /// </summary>
        private void SetConnectionProperties(string firstvar, string lastvar, ConnectionProperties props) {
            try {
                if (firstvar == "full address") {
                    props.Destination = lastvar;
                }
            } catch (Exception) {
            }
        }

        /// <summary>
        /// Any key without a case, such as "winposstr", leaves the object unchanged, as does a
        /// width or height that Convert.ToInt32 cannot parse.
        /// </summary>
        private void SetDisplayProperties(string firstvar, string lastvar, DisplayProperties props) {
            try {
                switch (firstvar) {
                    case "desktopwidth":
                        props.ResolutionX = Convert.ToInt32(lastvar);
                        break;
                    case "desktopheight":
                        props.ResolutionY = Convert.ToInt32(lastvar);
                        break;
                    case "screen mode id":
                        // Mode 1 selects a fixed-resolution window without auto-sizing; every
                        // other number, 2 included, selects full screen with auto-sizing on.
                        if (Convert.ToInt32(lastvar) == 1) {
                            props.AutoSize = false;
                            props.ConnectionPlace = ConnectionPlace.FixResolution;
                        } else {
                            props.AutoSize = true;
                            props.ConnectionPlace = ConnectionPlace.Fullscreen;
                        }
                        break;
                    case "winposstr":
                        break;
                }
            } catch (Exception) {
            }
        }

        /// <summary>
        /// Every number is read with Convert.ToInt32; a value that is not an integer throws, is
        /// caught below, and leaves that one property as it was.
        /// </summary>
        private void SetRdpConnectionProperty(string firstvar, string lastvar, RDPConnectionProperties props) {
            try {
                switch (firstvar) {
                    // "negotiate security layer" and "enablecredsspsupport" both write
                    // DisableCredSSP, so the one that comes later in the file
                    // wins. For example, "negotiate security layer:i:1" then
                    // "enablecredsspsupport:i:1" ends with DisableCredSSP false.
                    case "negotiate security layer":
                        // Layer 0 turns CredSSP off; any other layer number turns it on.
                        props.DisableCredSSP = (Convert.ToInt32(lastvar) == 0);
                        break;
                    case "autoreconnection enabled":
                        props.ReconnectIfConnectionDroped = (Convert.ToInt32(lastvar) == 1);
                        break;
                    // Both keys write ConnectToConsole, so the later of the two lines in the file
                    // decides it.
                    case "administrative session":
                    case "connect to console":
                        props.ConnectToConsole = (Convert.ToInt32(lastvar) == 1);
                        break;
                    case "server port":
                        // Port is stored as read, with no range check.
                        props.Port = Convert.ToInt32(lastvar);
                        break;
                    case "compression":
                        props.Compression = (Convert.ToInt32(lastvar) == 1);
                        break;
                    case "use multimon":
                        props.UseMultiMonitor = (Convert.ToInt32(lastvar) == 1);
                        break;
                    case "enablecredsspsupport":
                        // Only the value 1 keeps CredSSP on; 0 or any other number sets
                        // DisableCredSSP to true.
                        props.DisableCredSSP = (Convert.ToInt32(lastvar) == 1 ? false : true);
                        break;
                    case "load balancer info":
                        props.LoadBalancerInfo = lastvar;
                        break;
                    case "authentication level":
                        // Level 1 maps to RequireAuth, 2 to AttemptAuth, and 0 and 3 both map to NoAuth.
                        // Any other number leaves Authentication unchanged.
                        switch (Convert.ToInt32(lastvar)) {
                            case 0:
                                props.Authentication = RDPConnectionProperties.AuthenticationLevel.NoAuth;
                                break;
                            case 1:
                                props.Authentication = RDPConnectionProperties.AuthenticationLevel.RequireAuth;
                                break;
                            case 2:
                                props.Authentication = RDPConnectionProperties.AuthenticationLevel.AttemptAuth;
                                break;
                            case 3:
                                props.Authentication = RDPConnectionProperties.AuthenticationLevel.NoAuth;
                                break;
                        }
                        break;
                }
            } catch (Exception) {
            }
        }

        /// <summary>
        /// Flags here are true only for exactly 1, so a value such as 2 switches the resource off.
        /// </summary>
        private void SetRdpLocalResourcesProperty(string firstvar, string lastvar, RDPLocalResourcesProperties props) {
            try {
                switch (firstvar) {
                    case "redirectprinters":
                        props.Printer = (Convert.ToInt32(lastvar) == 1);
                        break;
                    case "redirectcomports":
                        props.Serial = (Convert.ToInt32(lastvar) == 1);
                        break;
                    case "redirectsmartcards":
                        props.SmartCard = (Convert.ToInt32(lastvar) == 1);
                        break;
                    case "redirectclipboard":
                        props.ClipBoard = (Convert.ToInt32(lastvar) == 1);
                        break;
                    case "keyboardhook":
                        // The number is cast straight to the enum, so a value with no named member
                        // is still stored rather than rejected.
                        props.KeyboardMode = (RDPLocalResourcesProperties.RDPKeyboardMode)Convert.ToInt32(lastvar);
                        break;
                    case "drivestoredirect":
                        // An empty list, as in "drivestoredirect:s:", turns local drive
                        // redirection off.
                        if (string.IsNullOrEmpty(lastvar)) {
                            props.LocalDrives = false;
                        } else {
                            props.LocalDrives = true;
                            // "*" redirects all drives and leaves RdpDrives as it was.
                            if (lastvar == "*") {
                                props.DynamicLocalDrives = true;
                            } else {
                                // A list replaces RdpDrives with one entry per piece, numbered
                                // from 0 in file order. "C:\;D:\;" gives three entries, C:\ as 0,
                                // D:\ as 1 and an empty piece as 2, because the trailing ';'
                                // leaves an empty string.
                                string[] drives = lastvar.Split(new char[] {
                                    ';'
                                });
                                if (drives != null) {
                                    props.RdpDrives = new List<RdpDrive>();
                                    int i = 0;
                                    string[] array = drives;
                                    for (int j = 0; j < array.Length; j++) {
                                        string str = array[j];
                                        props.RdpDrives.Add(new RdpDrive(str, true, i));
                                        i++;
                                    }
                                }
                            }
                        }
                        break;
                    case "audiomode":
                        // 1 means play on the server and 0 means redirect. Any other number,
                        // including 2, means None.
                        if (Convert.ToInt32(lastvar) == 1) {
                            props.RemoteAudioPlayback = RDPLocalResourcesProperties.RDPRemoteAudioPlayback.PlayOnServer;
                        } else if (Convert.ToInt32(lastvar) == 0) {
                            props.RemoteAudioPlayback = RDPLocalResourcesProperties.RDPRemoteAudioPlayback.Redirect;
                        } else {
                            props.RemoteAudioPlayback = RDPLocalResourcesProperties.RDPRemoteAudioPlayback.None;
                        }
                        break;
                    case "audiocapturemode":
                        // Only 1 turns recording on; 0 or any other number sets DoNotRecord.
                        if (Convert.ToInt32(lastvar) == 1) {
                            props.RemoteAudioRecording = RDPLocalResourcesProperties.RDPRemoteAudioRecording.RecordFromThisComputer;
                        } else {
                            props.RemoteAudioRecording = RDPLocalResourcesProperties.RDPRemoteAudioRecording.DoNotRecord;
                        }
                        break;
                }
            } catch (Exception) {
            }
        }

        /// <summary>
        /// Hostname and rdgateway both write Servername, so the later line wins; numbers with no
        /// case below leave LogonType or UsageType unchanged.
        /// </summary>
        private void SetRdpGatewayProperties(string firstvar, string lastvar, RDPGatewayProperties props) {
            try {
                switch (firstvar) {
                    case "gatewayhostname":
                    case "rdgateway":
                        props.Servername = lastvar;
                        break;
                    case "gatewaycredentialssource":
                        // Sources 0, 1 and 4 map to a logon type; 2, 3 or any other number keeps
                        // the current LogonType.
                        switch (Convert.ToInt32(lastvar)) {
                            case 0:
                                props.LogonType = RDGatewayLogonTypes.UsernamePassword;
                                break;
                            case 1:
                                props.LogonType = RDGatewayLogonTypes.SmartCard;
                                break;
                            case 4:
                                props.LogonType = RDGatewayLogonTypes.Auto;
                                break;
                        }
                        break;
                    case "gatewayusagemethod":
                        // Methods 0 and 4 turn the gateway off, 1 and 3 use it without bypass, and
                        // only 2 uses it while bypassing it for local addresses. Each handled case
                        // sets both fields together.
                        switch (Convert.ToInt32(lastvar)) {
                            case 0:
                                props.UsageType = RDPGatewayProperties.RDGatewayUsageTypes.DoNotUse;
                                props.BypassRDG = false;
                                break;
                            case 1:
                                props.UsageType = RDPGatewayProperties.RDGatewayUsageTypes.UseThese;
                                props.BypassRDG = false;
                                break;
                            case 2:
                                props.UsageType = RDPGatewayProperties.RDGatewayUsageTypes.UseThese;
                                props.BypassRDG = true;
                                break;
                            case 3:
                                props.UsageType = RDPGatewayProperties.RDGatewayUsageTypes.UseThese;
                                props.BypassRDG = false;
                                break;
                            case 4:
                                props.UsageType = RDPGatewayProperties.RDGatewayUsageTypes.DoNotUse;
                                props.BypassRDG = false;
                                break;
                        }
                        break;
                    case "gatewayprofileusagemethod":
                        break;
                }
            } catch (Exception) {
            }
        }

        /// <summary>
        /// Keys without a case here, such as "disable menu anims", change nothing.
        /// </summary>
        private void SetRdpExperienceProperties(string firstvar, string lastvar, RDPExperienceProperties props) {
            try {
                switch (firstvar) {
                    case "session bpp":
                        // Only 8, 15, 16, 24 and 32 are recognised; a depth of 12, for example,
                        // keeps the current ColorDepth.
                        switch (Convert.ToInt32(lastvar)) {
                            case 8:
                                props.ColorDepth = RDPExperienceProperties.RDPColorDepthTypes._8bit;
                                break;
                            case 15:
                                props.ColorDepth = RDPExperienceProperties.RDPColorDepthTypes._15bit;
                                break;
                            case 16:
                                props.ColorDepth = RDPExperienceProperties.RDPColorDepthTypes._16bit;
                                break;
                            case 24:
                                props.ColorDepth = RDPExperienceProperties.RDPColorDepthTypes._24bit;
                                break;
                            case 32:
                                props.ColorDepth = RDPExperienceProperties.RDPColorDepthTypes._32bit;
                                break;
                        }
                        break;
                    case "bandwidthautodetect":
                        props.DetectConnectionQuality = (Convert.ToInt32(lastvar) == 1);
                        break;
                    case "redirectdirectx":
                        props.DirectX = (Convert.ToInt32(lastvar) == 1);
                        break;
                    case "allow desktop composition":
                        props.DesktopComposition = (Convert.ToInt32(lastvar) == 1);
                        break;
                    case "allow font smoothing":
                        props.FontSmoothing = (Convert.ToInt32(lastvar) == 1);
                        break;
                    case "smart sizing":
                        props.SmartSizing = (Convert.ToInt32(lastvar) == 1);
                        break;
                    case "disable wallpaper":
                        // The disable flags are inverted: "disable wallpaper:i:1" sets
                        // DesktopBackground false and 0 sets it true, and any other number also
                        // gives false.
                        props.DesktopBackground = ((Convert.ToInt32(lastvar) == 0));
                        break;
                    case "disable full window drag":
                        props.ShowContentsWhileDraging = ((Convert.ToInt32(lastvar) == 0));
                        break;
                    case "disable themes":
                        props.VisualStyles = ((Convert.ToInt32(lastvar) == 0));
                        break;
                    case "bitmapcachepersistenable":
                        props.BitmapCaching = (Convert.ToInt32(lastvar) == 1);
                        break;
                }
            } catch (Exception) {
            }
        }

        private void SetRdpStartProgramProperties(string firstvar, string lastvar, RDPStartProgramProperties props) {
            try {
                switch (firstvar) {
                    // "alternate shell" and "remoteapplicationprogram" both write ExecutablePath,
                    // so the one later in the file sets the path that is stored.
                    case "alternate shell":
                        props.ExecutablePath = lastvar;
                        break;
                    case "shell working directory":
                        props.StartFolder = lastvar;
                        break;
                    case "remoteapplicationmode":
                        // Only 1 turns StartProgram on; a value that is not an integer leaves it
                        // unchanged.
                        props.StartProgram = (Convert.ToInt32(lastvar) == 1);
                        break;
                    case "remoteapplicationprogram":
                        props.ExecutablePath = lastvar;
                        break;
                }
            } catch (Exception) {
            }
        }
    }
}
