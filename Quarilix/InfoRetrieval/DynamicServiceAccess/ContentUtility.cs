using System;
using System.Web;
using System.Web.Services.Protocols;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;

namespace Quarilix.InfoRetrieval.DynamicServiceAccess
{
/// <summary>
/// Utility methods used to aid in replacing tokens in UrlParameterwriter files
/// </summary>
public class ContentUtility
{
    public enum Types{XMLDATADOCUMENT,XMLDOCUMENT,BOOL,BYTE,CHAR,DECIMAL,DOUBLE,FLOAT,INT,LONG,SBYTE,SHORT,STRING, UINT,ULONG,USHORT,undefined};

    private struct conversion
    {
        public Types type;
        public string name;

        public conversion(Types type, string name)
        {
            this.type = type;
            this.name = name;
        }
    }

    /// <summary>
    /// Pairs each enum value with its C# type name; FromString and FromEnum read it in both
    /// directions.
    /// </summary>
    private static conversion[] cm_table = new conversion[]
    {
        new conversion(Types.XMLDATADOCUMENT, "XmlDataDocument"),
        new conversion(Types.XMLDOCUMENT, "XmlDocument"),
        new conversion(Types.BOOL, "bool"),
        new conversion(Types.BYTE, "byte"),
        new conversion(Types.CHAR,"char"),
        new conversion(Types.DECIMAL, "decimal"),
        new conversion(Types.DOUBLE, "double"),
        new conversion(Types.FLOAT, "float"),
        new conversion(Types.INT, "int"),
        new conversion(Types.LONG, "long"),
        new conversion(Types.SBYTE, "sbyte"),
        new conversion(Types.SHORT, "short"),
        new conversion(Types.STRING, "string"),
        new conversion(Types.UINT, "uint"),
        new conversion(Types.ULONG, "ulong"),
        new conversion(Types.USHORT, "ushort")
    };

    /// <summary>
    /// Converts a string return type to it's enum counterpart.
    /// </summary>
    /// <param name="Descr">The String representation of the type (I.E., "bool, int, uint, etc").</param>
    /// <returns>Returns the ContentUtility.Types enum that matches the string.</returns>
    public static Types FromString(string Descr)
    {
        // Linear search with exact, case-sensitive match; an unknown name returns undefined.
        foreach(conversion c in cm_table)
            if(c.name == Descr) return c.type;
        
        return Types.undefined;
    }

    /// <summary>
    /// Converts a ContentUtility.Types enum to its string representation.
    /// </summary>
    /// <param name="type">The enumerated type.</param>
    /// <returns>Returns the matching string, or an empty string if none matches.</returns>
    public static string FromEnum(Types type)
    {
        foreach(conversion c in cm_table)
            if(c.type == type) return c.name;
        
        // Types.undefined has no table entry and maps here.
        return "";
    }

    /// <summary>
    /// Converts a String or Type Content type to a ContentUtility.Type enum.
    /// </summary>
    /// <param name="type">An object containing a string or type.</param>
    /// <returns>Returns the ContentUtility.Types enum that matches the object. Returns Types.undefined
    /// upon conversion error.</returns>
    public static Types FromType(object type)
    {
        // XmlDataDocument derives from XmlDocument, so it must be tested first or it would map to
        // XMLDOCUMENT.
        if(type is System.Xml.XmlDataDocument) return Types.XMLDATADOCUMENT;
        if(type is System.Xml.XmlDocument) return Types.XMLDOCUMENT;
        if(type is bool)    return Types.BOOL;
        if(type is byte)    return Types.BYTE;
        if(type is char)    return Types.CHAR;
        if(type is decimal) return Types.DECIMAL;
        if(type is double)  return Types.DOUBLE;
        if(type is float)   return Types.FLOAT;
        if(type is int)     return Types.INT;
        if(type is long)    return Types.LONG;
        if(type is sbyte)   return Types.SBYTE;
        if(type is short)   return Types.SHORT;
        if(type is string)  return Types.STRING;
        if(type is uint)    return Types.UINT;
        if(type is ulong)   return Types.ULONG;
        if(type is ushort)  return Types.USHORT;
        
        return Types.undefined;
    }

    /// <summary>
    /// Makes an array of objects from a parameter list.
    /// </summary>
    /// <param name="input">A List of objects</param>
    /// <returns>An array containing the objects passed in.</returns>
    public static object[] ToArray(params object[] input) {return input;}

    /// <summary>
    /// Replaces tokens in a URL with values.
    /// </summary>
    /// <param name="mask">A string containing a replaceable tokens ([%])</param>
    /// <param name="values">An array of replacement values.</param>
    /// <returns>A string containing the new URL.</returns>
    public static string ReplaceTokens(string mask, object[] values)
    {
        string val;
        string mas = (string)mask.Clone();
        int index = 0;
        // A null values array throws here, before any replacement.
        int length = values.GetLength(0);		
		
        // The search only continues while i > 0, so a token at position 0 is never replaced; with
        // no token found (-1) nothing changes. Extra values are ignored and extra tokens stay as
        // "[%]".
        for(int i = mas.IndexOf("[%]",0); i > 0 && index < length; index++)
        {
            mas = mas.Remove(i,3);		    
            // A null entry in values throws here.
            val = values[index].ToString();
            // Each value is URL-encoded, so a value "a b&c" is inserted as "a+b%26c".
            val = HttpUtility.UrlEncode(val);
            mas = mas.Insert(i, val);
            // Resume after the inserted text so an encoded value containing "[%]" is not itself
            // replaced; "[%]" encodes to "%5b%25%5d" anyway.
            i = mas.IndexOf("[%]", i + val.Length);
        }

        return mas;
    }
}

}
