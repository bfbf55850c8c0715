using System;
using System.Web;
using System.Web.Services.Protocols;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;

namespace Quarilix.InfoRetrieval.DynamicServiceAccess
{
/// <summary>
/// Calls an HTTP GET web service whose URL contains replaceable tokens and returns a typed result.
/// </summary>
public class DynamicService : HttpGetClientProtocol
{
    private object m_result;
    private ContentUtility.Types m_type;
    private object[] m_args;
    private string m_url;

    /// <summary>
    /// Mono's Url turns the "[%]" tokens into "[%25]", so the URL is kept here as it was given.
    /// </summary>
    public new string Url
    {
        get { return m_url; }
        set { m_url = value; base.Url = value; }
    }

    public DynamicService(string URL)
    {
        this.Url = URL;
        m_result = null;
        m_type = ContentUtility.Types.undefined;
        m_args = null;
    }

    public DynamicService(string URL, object type, object[] values)
    {
        this.Url = URL;
        m_result = null;
        m_type = ContentUtility.FromType(type);
        m_args = values;
    }

    public DynamicService(string URL, ContentUtility.Types type, object[] values)
    {
        this.Url = URL;
        m_result = null;
        m_type = type;
        m_args = values;
    }

    public object GetResult(object type, object[] values)
    {
        return this.GetResult(ContentUtility.FromType(type), values);
    }

    public object GetResult(ContentUtility.Types type, object[] values)
    {
        m_type = type;
        m_args = values;
        return this.GetResult(true);
    }

    /// <summary>
    /// The bool parameter only distinguishes this overload from the public parameterless GetResult,
    /// which reads the stored value.
    /// </summary>
    protected object GetResult(bool y)
    {
        object result = null;

        // An undefined type performs no request and returns null.
        if(m_type != ContentUtility.Types.undefined)
        {	
            try
            {
                if(m_type == ContentUtility.Types.XMLDATADOCUMENT)
                    result = GetXmlDataDocResult();
                else if(m_type == ContentUtility.Types.XMLDOCUMENT)
                    result = GetXmlDocResult();
                else if(m_type == ContentUtility.Types.BOOL)
                    result = GetBoolResult();
                else if(m_type == ContentUtility.Types.BYTE)
                    result = GetByteResult();
                else if(m_type == ContentUtility.Types.CHAR)
                    result = GetCharResult();
                else if(m_type == ContentUtility.Types.DECIMAL)
                    result = GetDecimalResult();
                else if(m_type == ContentUtility.Types.DOUBLE)
                    result = GetDoubleResult();
                else if(m_type == ContentUtility.Types.FLOAT)
                    result = GetFloatResult();
                else if(m_type == ContentUtility.Types.INT)
                    result = GetIntResult();
                else if(m_type == ContentUtility.Types.LONG)
                    result = GetLongResult();
                else if(m_type == ContentUtility.Types.SBYTE)
                    result = GetSByteResult();
                else if(m_type == ContentUtility.Types.SHORT)
                    result = GetShortResult();
                else if(m_type == ContentUtility.Types.STRING)
                    result = GetStringResult();
                else if(m_type == ContentUtility.Types.UINT)
                    result = GetUIntResult();
                else if(m_type == ContentUtility.Types.ULONG)
                    result = GetULongResult();
                else if(m_type == ContentUtility.Types.USHORT)
                    result = GetUShortResult();
            }
            catch
            {
                result = null;
            }
        }

        return result;
    }

    public System.Xml.XmlDataDocument GetXmlDataDocResult()
    {
        // The document is first fetched as a string reply and then parsed, so the service must
        // return XML text wrapped as a string.
        string doc = GetStringResult();
        System.Xml.XmlDataDocument result = new System.Xml.XmlDataDocument();
        // With no resolver, external DTDs and entities in the reply are not fetched.
        result.XmlResolver = null;
        result.LoadXml(doc);
        return result;
    }

    public System.Xml.XmlDocument GetXmlDocResult()
    {
        string doc = GetStringResult();
        System.Xml.XmlDocument result = new XmlDocument();
        result.XmlResolver = null;
        result.LoadXml(doc);
        return result;
    }

    /// <summary>
    /// Retrieves a Boolean return type from a UrlParameterWriter
    /// </summary>
    /// <returns>Returns a boolean.</returns>
    [HttpMethod(typeof(XmlReturnReader), typeof(UrlParameterWriter))]
    public bool GetBoolResult()	
    {
        // Tokens are replaced on every call from the current Url and m_args, so Url itself keeps
        // its "[%]" placeholders for reuse.
        string URL = ContentUtility.ReplaceTokens(Url, m_args);
        // Invoke reads the XML reply according to the HttpMethod attribute; the unboxing cast
        // requires the reply to be exactly this type.
        return (bool)Invoke("GetBoolResult", URL, new Object[0]);
    }

    /// <summary>
    /// Retrieves a Byte return type from a UrlParameterWriter
    /// </summary>
    /// <returns>Returns a byte.</returns>
    [HttpMethod(typeof(XmlReturnReader), typeof(UrlParameterWriter))]
    public byte GetByteResult()
    {
        string URL = ContentUtility.ReplaceTokens(Url, m_args);
        return (byte)Invoke("GetByteResult", URL, new Object[0]);
    }

    /// <summary>
    /// Retrieves a Char return type from a UrlParameterWriter
    /// </summary>
    /// <returns>Returns a char.</returns>
    [HttpMethod(typeof(XmlReturnReader), typeof(UrlParameterWriter))]
    public char GetCharResult()
    {
        string URL = ContentUtility.ReplaceTokens(Url, m_args);
        return (char)Invoke("GetCharResult", URL, new Object[0]);
    }

    /// <summary>
    /// Retrieves a Decimal return type from a UrlParameterWriter
    /// </summary>
    /// <returns>Returns a decimal.</returns>
    [HttpMethod(typeof(XmlReturnReader), typeof(UrlParameterWriter))]
    public decimal GetDecimalResult()
    {
        string URL = ContentUtility.ReplaceTokens(Url, m_args);
        return (decimal)Invoke("GetDecimalResult", URL, new Object[0]);
    }

    /// <summary>
    /// Retrieves a Double return type from a UrlParameterWriter
    /// </summary>
    /// <returns>Returns a double.</returns>
    [HttpMethod(typeof(XmlReturnReader), typeof(UrlParameterWriter))]
    public double GetDoubleResult()
    {
        string URL = ContentUtility.ReplaceTokens(Url, m_args);
        return (double)Invoke("GetDoubleResult", URL, new Object[0]);
    }

    /// <summary>
    /// Retrieves a Float return type from a UrlParameterWriter
    /// </summary>
    /// <returns>Returns a float.</returns>
    [HttpMethod(typeof(XmlReturnReader), typeof(UrlParameterWriter))]
    public float GetFloatResult()
    {
        string URL = ContentUtility.ReplaceTokens(Url, m_args);
        return (float)Invoke("GetFloatResult", URL, new Object[0]);
    }

    /// <summary>
    /// Retrieves an Integer return type from a UrlParameterWriter
    /// </summary>
    /// <returns>Returns an integer.</returns>
    [HttpMethod(typeof(XmlReturnReader), typeof(UrlParameterWriter))]
    public int GetIntResult()
    {
        string URL = ContentUtility.ReplaceTokens(Url, m_args);
        return (int)Invoke("GetIntResult", URL, new Object[0]);
    }

    /// <summary>
    /// Retrieves a Long return type from a UrlParameterWriter
    /// </summary>
    /// <returns>Returns a long.</returns>
    [HttpMethod(typeof(XmlReturnReader), typeof(UrlParameterWriter))]
    public long GetLongResult()
    {
        string URL = ContentUtility.ReplaceTokens(Url, m_args);
        return (long)Invoke("GetLongResult", URL, new Object[0]);
    }

    /// <summary>
    /// Retrieves an SByte return type from a UrlParameterWriter
    /// </summary>
    /// <returns>Returns an sbyte.</returns>
    [HttpMethod(typeof(XmlReturnReader), typeof(UrlParameterWriter))]
    public sbyte GetSByteResult()
    {
        string URL = ContentUtility.ReplaceTokens(Url, m_args);
        return (sbyte)Invoke("GetSByteResult", URL, new Object[0]);
    }

    /// <summary>
    /// Retrieves a Short return type from a UrlParameterWriter
    /// </summary>
    /// <returns>Returns a short.</returns>
    [HttpMethod(typeof(XmlReturnReader), typeof(UrlParameterWriter))]
    public short GetShortResult()
    {
        string URL = ContentUtility.ReplaceTokens(Url, m_args);
        return (short)Invoke("GetShortResult", URL, new Object[0]);
    }

    /// <summary>
    /// Retrieves a UInt return type from a UrlParameterWriter
    /// </summary>
    /// <returns>Returns a uint.</returns>
    [HttpMethod(typeof(XmlReturnReader), typeof(UrlParameterWriter))]
    public uint GetUIntResult()
    {
        string URL = ContentUtility.ReplaceTokens(Url, m_args);
        return (uint)Invoke("GetUIntResult", URL, new Object[0]);
    }

    /// <summary>
    /// Retrieves a ULong return type from a UrlParameterWriter
    /// </summary>
    /// <returns>Returns a ulong.</returns>
    [HttpMethod(typeof(XmlReturnReader), typeof(UrlParameterWriter))]
    public ulong GetULongResult()
    {
        string URL = ContentUtility.ReplaceTokens(Url, m_args);
        return (ulong)Invoke("GetULongResult", URL, new Object[0]);
    }

    /// <summary>
    /// Retrieves a UShort return type from a UrlParameterWriter
    /// </summary>
    /// <returns>Returns a ushort.</returns>
    [HttpMethod(typeof(XmlReturnReader), typeof(UrlParameterWriter))]
    public ushort GetUShortResult()
    {
        string URL = ContentUtility.ReplaceTokens(Url, m_args);
        return (ushort)Invoke("GetUShortResult", URL, new Object[0]);
    }

    /// <summary>
    /// Retrieves a String return type from a UrlParameterWriter
    /// </summary>
    /// <returns>Returns a string.</returns>
    [HttpMethod(typeof(XmlReturnReader), typeof(UrlParameterWriter))]
    public string GetStringResult()
    {
        string URL = ContentUtility.ReplaceTokens(Url, m_args);
        return (string)Invoke("GetStringResult", URL, new Object[0]);
    }

    /// <summary>
    /// Performs the request on the calling thread and keeps the result for later pickup; meant as a
    /// ThreadStart target via the parameterless overload.
    /// </summary>
    public void StoreResult(object type, object[] values)
    {
        this.StoreResult(ContentUtility.FromType(type), values);
    }

    /// <summary>
    /// m_type and m_args are set without locking, so concurrent StoreResult calls on one instance
    /// can mix each other's arguments.
    /// </summary>
    public void StoreResult(ContentUtility.Types type, object[] values)
    {
        m_type = type;
        m_args = values;
        this.StoreResult();
    }

    public void StoreResult()
    {
        // The request runs outside the lock so GetResult readers are not blocked during the
        // network call.
        object result = this.GetResult(true);

        lock(this)
        {
            m_result = result;
        }
    }

    /// <summary>
    /// Returns the last stored result, or null before any StoreResult completes or when the stored
    /// call failed.
    /// </summary>
    public object GetResult()
    {
        lock(this)
        {
            return m_result;
        }
    }
}

}
