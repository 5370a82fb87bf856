/*
 * Reads values out of XmlDocument and XmlNode trees by XPath, attribute name or inner text, and
 * converts them to string, int, double or bool, using the invariant culture where a culture
 * applies. Each getter first resets its ref output to null, zero or false, then runs the lookup
 * inside a try. On any failure it throws a new Exception naming the path or attribute and the
 * surrounding XML, or, when DisableError is true, returns with the reset value. The
 * document-and-path GetInnerText overloads pass their result from GetSingleNode into the node
 * overload of the same type. IsBroken and GetFilePath inspect a file or a document rather than
 * reading values from it.
 */
using System;
using Microsoft.VisualBasic.CompilerServices;
using System.Xml;
using System.IO;
using System.Configuration;
using System.Runtime.InteropServices;

#pragma warning disable 1591

namespace MS.VB.Utils.XMLUtilities
{
    /// <summary>
    /// StandardModule marks this sealed class as a Visual Basic module, so all its members are
    /// static and Visual Basic callers can call them without the class name.
    /// </summary>
    [StandardModule]
    public sealed class XMLReadUtilities
    {

        /// <summary>
        /// Returns the first node matching xPath through the ref Node; no match and an invalid
        /// XPath expression both end in the catch and produce the same message.
        /// </summary>
        public static void GetSingleNode(ref XmlDocument xmlDocument, ref string xPath, ref XmlNode Node, [Optional, DefaultParameterValue(false)] bool DisableError)
        {
            // Clearing the output before the try means a swallowed failure hands back null rather
            // than whatever the caller's variable held before; every getter here does the same.
            Node = null;
            try
            {
                Node = xmlDocument.SelectSingleNode(xPath);
                if (Node == null)
                    throw new Exception();
            }
            catch (Exception)
            {
                // The original exception is dropped and replaced by one whose message includes the
                // whole document's OuterXml, which can be long for large documents.
                if (DisableError == false)
                    throw new Exception("Failed to get " + xPath + " in " + xmlDocument.OuterXml);
            }
        }

        public static void GetNodes(ref XmlDocument xmlDocument, ref string xPath, ref XmlNodeList NodeList, [Optional, DefaultParameterValue(false)] bool DisableError)
        {
            NodeList = null;
            try
            {
                NodeList = xmlDocument.SelectNodes(xPath);
                // A path that matches nothing gives an empty list rather than null, so it passes
                // this check; in practice only an invalid expression reaches the catch.
                if (NodeList == null)
                    throw new Exception();
            }
            catch (Exception)
            {
                if (DisableError == false)
                    throw new Exception("Failed to get " + xPath + " in " + xmlDocument.OuterXml);
            }
        }

        /// <summary>
        /// Works like the document overload, but relative paths are evaluated with xmlNode as the
        /// context node; the message uses ?. so a null xmlNode still produces the descriptive
        /// exception.
        /// </summary>
        public static void GetSingleNode(ref XmlNode xmlNode, ref string xPath, ref XmlNode Node, [Optional, DefaultParameterValue(false)] bool DisableError)
        {
            Node = null;
            try
            {
                Node = xmlNode.SelectSingleNode(xPath);
                if (Node == null)
                    throw new Exception();
            }
            catch (Exception)
            {
                if (DisableError == false)
                    throw new Exception("Failed to get " + xPath + " in " + xmlNode?.OuterXml);
            }
        }

        public static void GetNodes(ref XmlNode xmlNode, ref string xPath, ref XmlNodeList NodeList, [Optional, DefaultParameterValue(false)] bool DisableError)
        {
            NodeList = null;
            try
            {
                NodeList = xmlNode.SelectNodes(xPath);
                if (NodeList == null)
                    throw new Exception();
            }
            catch (Exception)
            {
                if (DisableError == false)
                    throw new Exception("Failed to get " + xPath + " in " + xmlNode?.OuterXml);
            }
        }

        /// <summary>
        /// A missing attribute makes GetNamedItem return null, and reading Value then throws; that
        /// is the not-found path. A null xmlNode or a node without attributes also fails there.
        /// </summary>
        public static void GetAttribute(ref XmlNode xmlNode, ref string Name, ref string Value, [Optional, DefaultParameterValue(false)] bool DisableError)
        {
            // An attribute that is present with an empty value returns an empty string, not null,
            // so null after a DisableError = true call means the lookup failed.
            Value = null;
            try
            {
                Value = xmlNode.Attributes.GetNamedItem(Name).Value;
            }
            catch (Exception)
            {
                if (DisableError == false)
                    throw new Exception("Failed to get " + Name + " in " + xmlNode?.OuterXml);
            }
        }

        public static void GetAttribute(ref XmlNode xmlNode, ref string Name, ref int Value, [Optional, DefaultParameterValue(false)] bool DisableError)
        {
            Value = 0;
            try
            {
                string sValue = xmlNode.Attributes.GetNamedItem(Name).Value;
                // An empty or whitespace-only attribute yields 0 without error; otherwise "42"
                // gives 42, while "4.2" or "3000000000" (beyond Int32) throw inside int.Parse and
                // leave Value at 0.
                if (!string.IsNullOrWhiteSpace(sValue))
                    Value = int.Parse(sValue, System.Globalization.CultureInfo.InvariantCulture);
            }
            catch (Exception)
            {
                if (DisableError == false)
                    throw new Exception("Failed to get " + Name + " in " + xmlNode?.OuterXml);
            }
        }

        public static void GetAttribute(ref XmlNode xmlNode, ref string Name, ref double Value, [Optional, DefaultParameterValue(false)] bool DisableError)
        {
            Value = 0;
            try
            {
                string sValue = xmlNode.Attributes.GetNamedItem(Name).Value;
                // The invariant culture reads "." as the decimal point: "1.5" gives 1.5, and "1,5"
                // gives 15 because the comma is accepted as a thousands separator.
                if (!string.IsNullOrWhiteSpace(sValue))
                    Value = double.Parse(sValue, System.Globalization.CultureInfo.InvariantCulture);
            }
            catch (Exception)
            {
                if (DisableError == false)
                    throw new Exception("Failed to get " + Name + " in " + xmlNode?.OuterXml);
            }
        }

        public static void GetAttribute(ref XmlNode xmlNode, ref string Name, ref bool Value, [Optional, DefaultParameterValue(false)] bool DisableError)
        {
            Value = false;
            try
            {
                string sValue = xmlNode.Attributes.GetNamedItem(Name).Value;
                // bool.Parse ignores case and surrounding whitespace, so "True" and " false "
                // parse, while "1" or "yes" throw and take the error path.
                if (!string.IsNullOrWhiteSpace(sValue))
                    Value = bool.Parse(sValue);
            }
            catch (Exception)
            {
                if (DisableError == false)
                    throw new Exception("Failed to get " + Name + " in " + xmlNode?.OuterXml);
            }
        }

        public static void GetInnerText(ref XmlDocument xmlDocument, ref string xPath, ref string Value, [Optional, DefaultParameterValue(false)] bool DisableError)
        {
            XmlNode Node = null;
            Value = null;
            try
            {
                // GetSingleNode receives the same DisableError. When it is false, a miss throws
                // there and this catch replaces that exception with one of the same form. When it
                // is true, GetSingleNode returns null silently, and the check below turns that
                // into the quiet failure path.
                GetSingleNode(ref xmlDocument, ref xPath, ref Node, DisableError);
                if (Node == null)
                    throw new Exception();
                GetInnerText(ref Node, ref Value, DisableError);
            }
            catch (Exception)
            {
                if (DisableError == false)
                    throw new Exception("Failed to get " + xPath + " in " + xmlDocument.OuterXml);
            }
        }

        public static void GetInnerText(ref XmlNode xmlNode, ref string Value, [Optional, DefaultParameterValue(false)] bool DisableError)
        {
            Value = null;
            try
            {
                if (xmlNode == null)
                    throw new Exception();
                // InnerText concatenates the text of all descendants, so an element with child
                // elements returns their texts joined together.
                Value = xmlNode.InnerText;
            }
            catch (Exception)
            {
                if (DisableError == false)
                    throw new Exception("Failed to get value in " + xmlNode?.OuterXml);
            }
        }

        public static void GetInnerText(ref XmlDocument xmlDocument, ref string xPath, ref int Value, [Optional, DefaultParameterValue(false)] bool DisableError)
        {
            XmlNode Node = null;
            Value = 0;
            try
            {
                GetSingleNode(ref xmlDocument, ref xPath, ref Node, DisableError);
                if (Node == null)
                    throw new Exception();
                GetInnerText(ref Node, ref Value, DisableError);
            }
            catch (Exception)
            {
                if (DisableError == false)
                    throw new Exception("Failed to get " + xPath + " in " + xmlDocument.OuterXml);
            }
        }

        public static void GetInnerText(ref XmlNode xmlNode, ref int Value, [Optional, DefaultParameterValue(false)] bool DisableError)
        {
            Value = 0;
            try
            {
                if (xmlNode == null)
                    throw new Exception();
                // Empty or whitespace-only text yields 0; since InnerText joins descendant text,
                // <a><b>1</b><c>2</c></a> reads as "12" and parses to 12.
                if (!string.IsNullOrWhiteSpace(xmlNode.InnerText))
                    Value = int.Parse(xmlNode.InnerText, System.Globalization.CultureInfo.InvariantCulture);
            }
            catch (Exception)
            {
                if (DisableError == false)
                    throw new Exception("Failed to get value in " + xmlNode?.OuterXml);
            }
        }

        public static void GetInnerText(ref XmlDocument xmlDocument, ref string xPath, ref double Value, [Optional, DefaultParameterValue(false)] bool DisableError)
        {
            XmlNode Node = null;
            Value = 0;
            try
            {
                GetSingleNode(ref xmlDocument, ref xPath, ref Node, DisableError);
                if (Node == null)
                    throw new Exception();
                GetInnerText(ref Node, ref Value, DisableError);
            }
            catch (Exception)
            {
                if (DisableError == false)
                    throw new Exception("Failed to get " + xPath + " in " + xmlDocument.OuterXml);
            }
        }

        public static void GetInnerText(ref XmlNode xmlNode, ref double Value, [Optional, DefaultParameterValue(false)] bool DisableError)
        {
            Value = 0;
            try
            {
                if (xmlNode == null)
                    throw new Exception();
                if (!string.IsNullOrWhiteSpace(xmlNode.InnerText))
                    Value = double.Parse(xmlNode.InnerText, System.Globalization.CultureInfo.InvariantCulture);
            }
            catch (Exception)
            {
                if (DisableError == false)
                    throw new Exception("Failed to get value in " + xmlNode?.OuterXml);
            }
        }

        /// <summary>
        /// Reports whether filePath fails to load as XML: true when the file does not exist or Load
        /// throws for malformed content or an I/O error, false otherwise; the loaded document is
        /// discarded.
        /// </summary>
        public static bool IsBroken(string filePath)
        {
            bool isBroken = false;
            XmlDocument xmlDocument = new XmlDocument();
            // With no resolver, Load does not fetch external DTDs or other resources that the file
            // references.
            xmlDocument.XmlResolver = null;
            try
            {
                // File.Exists returns false for a null or empty path, so those also count as
                // broken.
                if (!File.Exists(filePath))
                    throw new Exception();
                xmlDocument.Load(filePath);
            }
            catch (Exception)
            {
                isBroken = true;
            }
            return isBroken;
        }

        /// <summary>
        /// Returns the Filename of a ConfigXmlDocument, or null when xmlDocument is null, is a
        /// plain XmlDocument, or reading fails.
        /// </summary>
        public static string GetFilePath(ref XmlDocument xmlDocument)
        {
            string filePath = null;
            try
            {
                if (xmlDocument == null)
                    return filePath;
                // A plain XmlDocument fails this cast with InvalidCastException, which the empty
                // catch turns into a null result.
                ConfigXmlDocument cXmlDocument = (ConfigXmlDocument)xmlDocument;
                filePath = cXmlDocument.Filename;
            }
            catch (Exception)
            {
            }
            return filePath;
        }
    }
}
