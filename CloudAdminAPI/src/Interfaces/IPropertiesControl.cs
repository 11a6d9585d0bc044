using System;
using System.Collections.Generic;

namespace CloudAdminAPI.Interfaces
{
    /// <summary>A property page: Properties is the data object it shows; the getter reads the page back.</summary>
    public interface IPropertiesControl
    {
        object Properties { get; set; }
        bool ReadOnly { set; }
    }

    /// <summary>Called for each page whose data was stored, after the dialog saved.</summary>
    public interface IPropertiesControlSave
    {
        void AfterSave();
    }

    public interface IPropertiesControlMultiEditMode
    {
        bool MultiEdit { set; }
    }

    public interface IPropertiesControlWorkingProfileMode
    {
        bool WorkingProfileMode { set; }
    }

    /// <summary>Set when the page edits the default connection or a quick connect.</summary>
    public interface IPropertiesControlSettingsMode
    {
        bool SettingsMode { set; }
    }

    /// <summary>Told whether the dialog creates a new item.</summary>
    public interface IPropertiesItemCreate
    {
        bool CreateItem { set; }
    }

    /// <summary>A page that can make the dialog save (for example before a sync).</summary>
    public interface IPropertiesItemAccessSave
    {
        ICustomPropertiesDialogSave SaveOperator { set; }
    }

    /// <summary>A page that changes the dialog's title (the item name).</summary>
    public interface IPropertiesItemSetTitle
    {
        ICustomPropertiesDialogSetTitle SetTitleOperator { set; }
    }

    public interface ICustomPropertiesDialogSave
    {
        bool Save(bool closePropertiesDialog, bool saveAllWithoutChanges);
    }

    public interface ICustomPropertiesDialogSetTitle
    {
        void SetTitle(string itemName);
    }

    public delegate void CustomPropertiesDialogOKEnabled(bool enabled);

    /// <summary>A page that enables or disables the dialog's OK button.</summary>
    public interface ICustomPropertiesDialogOKEnabled
    {
        event CustomPropertiesDialogOKEnabled OKEnabled;
    }

    /// <summary>The dialog as the roles page sees it: shows or hides the property pages of roles.</summary>
    public interface IPropertiesDialogRoleAccessor
    {
        List<Guid> GetAllRoles();
        void SetNodeRole(INodeRole roleCategory, bool active);
        void RemoveNodeRolesNotActive(List<Guid> activeIds);
    }

    /// <summary>A data object that takes a value named by an attribute when several items are edited at once.</summary>
    public interface IMultiEditSetItemProps
    {
        void SetAttribute(string name, string value);
    }

    /// <summary>The fields (tags) changed on one page while editing several items.</summary>
    public interface IPropertiesItemMultiEdit
    {
        Guid PropertiesId { get; set; }
        Guid UserId { get; set; }
        List<string> MultiEditTags { get; set; }
        INodeRoleProperties NodeRole { get; set; }
    }
}
