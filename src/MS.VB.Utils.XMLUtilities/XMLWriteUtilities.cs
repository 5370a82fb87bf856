/*
 * Writes attributes and element text into an XmlDocument tree. Int and double values are formatted
 * with the invariant culture, doubles are rounded to six decimal places, and bools are written as
 * "True" or "False", so the parsers in XMLReadUtilities can read them back. Each setter works
 * inside a try and, on failure, throws a new Exception naming the attribute or the element's XML;
 * when DisableError is true the failure is swallowed. DeleteNode reuses
 * XMLReadUtilities.GetSingleNode to find the node it removes.
 */
using System;
using Microsoft.VisualBasic.CompilerServices;
using System.Xml;
using System.Runtime.InteropServices;

#pragma warning disable 1591

namespace MS.VB.Utils.XMLUtilities
{
    [StandardModule]
    public sealed class XMLWriteUtilities
    {

        /// <summary>
        /// The attribute is created by xmlDocument and must be appended to a node owned by that
        /// same document. A node from another document, a null node, a node without an attribute
        /// collection such as a text node, or an invalid attribute name all fail into the catch.
        /// </summary>
        public static void SetAttribute(ref XmlDocument xmlDocument, ref XmlNode xmlNode, ref string Name, ref string Value, [Optional, DefaultParameterValue(false)] bool DisableError)
        {
            try
            {
                XmlAttribute Attribute = xmlDocument.CreateAttribute(Name);
                Attribute.Value = Value;
                // Append replaces an existing attribute of the same name, removing the old one and
                // adding the new one at the end, so repeated calls do not duplicate attributes.
                xmlNode.Attributes.Append(Attribute);
            }
            catch (Exception)
            {
                if (DisableError == false)
                    throw new Exception("Failed to set " + Name + " in " + xmlNode?.OuterXml);
            }
        }

        public static void SetAttribute(ref XmlDocument xmlDocument, ref XmlNode xmlNode, ref string Name, ref int Value, [Optional, DefaultParameterValue(false)] bool DisableError)
        {
            try
            {
                XmlAttribute Attribute = xmlDocument.CreateAttribute(Name);
                Attribute.Value = Value.ToString(System.Globalization.CultureInfo.InvariantCulture);
                xmlNode.Attributes.Append(Attribute);
            }
            catch (Exception)
            {
                if (DisableError == false)
                    throw new Exception("Failed to set " + Name + " in " + xmlNode?.OuterXml);
            }
        }

        public static void SetAttribute(ref XmlDocument xmlDocument, ref XmlNode xmlNode, ref string Name, ref double Value, [Optional, DefaultParameterValue(false)] bool DisableError)
        {
            try
            {
                XmlAttribute Attribute = xmlDocument.CreateAttribute(Name);
                // Rounding keeps at most six decimal places: 3.14159265 is written as "3.141593",
                // with "." as the separator whatever the current culture.
                Attribute.Value = Math.Round(Value, 6).ToString(System.Globalization.CultureInfo.InvariantCulture);
                xmlNode.Attributes.Append(Attribute);
            }
            catch (Exception)
            {
                if (DisableError == false)
                    throw new Exception("Failed to set " + Name + " in " + xmlNode?.OuterXml);
            }
        }

        public static void SetAttribute(ref XmlDocument xmlDocument, ref XmlNode xmlNode, ref string Name, ref bool Value, [Optional, DefaultParameterValue(false)] bool DisableError)
        {
            try
            {
                XmlAttribute Attribute = xmlDocument.CreateAttribute(Name);
                // bool.ToString gives "True" or "False", and bool.Parse in XMLReadUtilities
                // accepts both.
                Attribute.Value = Value.ToString();
                xmlNode.Attributes.Append(Attribute);
            }
            catch (Exception)
            {
                if (DisableError == false)
                    throw new Exception("Failed to set " + Name + " in " + xmlNode?.OuterXml);
            }
        }

        /// <summary>
        /// Setting InnerText replaces all child nodes of the element with a single text node, and
        /// markup characters in Value are escaped as text rather than parsed.
        /// </summary>
        public static void SetInnerText(ref XmlElement xmlElement, ref string Value, [Optional, DefaultParameterValue(false)] bool DisableError)
        {
            try
            {
                if (xmlElement == null)
                    throw new Exception();
                xmlElement.InnerText = Value;
            }
            catch (Exception)
            {
                if (DisableError == false)
                    throw new Exception("Failed to set value in " + xmlElement?.OuterXml);
            }
        }

        public static void SetInnerText(ref XmlElement xmlElement, ref double Value, [Optional, DefaultParameterValue(false)] bool DisableError)
        {
            try
            {
                if (xmlElement == null)
                    throw new Exception();
                xmlElement.InnerText = Math.Round(Value, 6).ToString(System.Globalization.CultureInfo.InvariantCulture);
            }
            catch (Exception)
            {
                if (DisableError == false)
                    throw new Exception("Failed to set value in " + xmlElement?.OuterXml);
            }
        }

        public static void SetInnerText(ref XmlElement xmlElement, ref int Value, [Optional, DefaultParameterValue(false)] bool DisableError)
        {
            try
            {
                if (xmlElement == null)
                    throw new Exception();
                xmlElement.InnerText = Value.ToString(System.Globalization.CultureInfo.InvariantCulture);
            }
            catch (Exception)
            {
                if (DisableError == false)
                    throw new Exception("Failed to set value in " + xmlElement?.OuterXml);
            }
        }

        public static void SetInnerText(ref XmlElement xmlElement, ref bool Value, [Optional, DefaultParameterValue(false)] bool DisableError)
        {
            try
            {
                if (xmlElement == null)
                    throw new Exception();
                xmlElement.InnerText = Value.ToString();
            }
            catch (Exception)
            {
                if (DisableError == false)
                    throw new Exception("Failed to set value in " + xmlElement?.OuterXml);
            }
        }

        /// <summary>
        /// Removes only the first node matching xPath, if there is one; an absent path is a no-op
        /// rather than an error.
        /// </summary>
        public static void DeleteNode(ref XmlDocument xmlDocument, ref string xPath, [Optional, DefaultParameterValue(false)] bool DisableError)
        {
            XmlNode Node = null;
            try
            {
                // DisableError is forced true here, so a missing node or an invalid XPath is
                // swallowed and leaves Node null. The caller's DisableError then governs only a
                // failure to remove, such as when the match is an attribute or the document
                // itself, whose ParentNode is null.
                XMLReadUtilities.GetSingleNode(ref xmlDocument, ref xPath, ref Node, true);
                // The node leaves its parent, so the path no longer matches afterwards.
                if (Node != null)
                    Node.ParentNode.RemoveChild(Node);
            }
            catch (Exception)
            {
                // Unlike the getters, this message names only the path, not the surrounding XML.
                if (DisableError == false)
                    throw new Exception("Failed to delete " + xPath);
            }
        }
    }
}
