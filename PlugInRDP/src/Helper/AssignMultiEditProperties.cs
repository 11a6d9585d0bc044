/*
 * Holds one public method that accepts a type and an XML string but performs no work when called.
 */
using PlugInRDP;
using PlugInRDP.DataObjects;
using System;
using static AdminNodes.DataObjects.XMLData.MultiEditFormXML;

namespace PlugInRDP.Helper
{
    public class AssignMultiEditProperties
    {
        public void SetMultiEditProperties(Type propsType, string xml)
        {
        }
    }
}
