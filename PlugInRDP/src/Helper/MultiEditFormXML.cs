// The multi-edit form data that AssignMultiEditProperties imports statically; the file uses none of its members.
namespace AdminNodes.DataObjects.XMLData
{
    public static class MultiEditFormXML
    {
    }
}
