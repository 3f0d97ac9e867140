using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using System.Xml;
using Org.BouncyCastle.Crypto;
using Org.BouncyCastle.Crypto.Digests;
using Org.BouncyCastle.Crypto.Encodings;
using Org.BouncyCastle.Crypto.Engines;
using Org.BouncyCastle.Crypto.Parameters;
using Org.BouncyCastle.OpenSsl;

[EditorBrowsable(EditorBrowsableState.Never)]
[ComVisible(false)]
internal abstract class RecordBase
{
    /// <summary>
    /// The index.
    /// </summary>
    protected int Order;

    /// <summary>
    /// The digital signature associated with the object.
    /// </summary>
    protected string Payload;

    /// <summary>
    /// A reference to the log writer.
    /// </summary>
    protected ILogWriter Host;

    /// <summary>
    /// The cache of XML element names by data type.
    /// </summary>
    protected static Dictionary<Type, string> TypeNames;

    /// <summary>
    /// Static constructor.
    /// </summary>
    static RecordBase()
    {
        TypeNames = new Dictionary<Type, string>();
    }

    /// <summary>
    /// Constructor.
    /// </summary>
    public RecordBase() { }

    /// <summary>
    /// Constructor.
    /// </summary>
    /// <param name="app">An <see cref="ILogWriter"/> object.</param>
    public RecordBase(ILogWriter app)
    {
        Host = app;
    }

    /// <summary>
    /// Retrieves the associated digital signature.
    /// </summary>
    /// <returns>The digital signature string.</returns>
    public virtual string Signature()
    {
        return Payload;
    }

    /// <summary>
    /// Sets the digital signature to associate with this object.
    /// </summary>
    /// <param name="val">The value to assign.</param>
    public virtual void Signature(string val)
    {
        Payload = val;
    }

    /// <summary>
    /// Retrieves the object's index for sorting purposes.
    /// </summary>
    /// <returns>The integer index.</returns>
    public virtual int SortOrder()
    {
        return Order;
    }

    /// <summary>
    /// Assigns an index to the object for sorting purposes.
    /// </summary>
    /// <param name="val">The value to assign.</param>
    public virtual void SortOrder(int val)
    {
        Order = val;
    }

    /// <summary>
    /// Converts the object's state into an XML representation.
    /// </summary>
    /// <param name="fExcludeKeyAttributes">Identifies whether key attributes should be excluded from the encoding.</param>
    /// <returns>An XML string representation.</returns>
    public virtual string ToXml(bool fExcludeKeyAttributes)
    {
        string sEncodedValue = string.Format("<{0}>", GetXmlEncodingName(this));
        Dictionary<int, string> mapPropertiesToAttributes = GetPropertyAttributeMappingByID(this);

        for (int i = 1; i <= mapPropertiesToAttributes.Keys.Count; i++)
        {
            string sPropertyName = mapPropertiesToAttributes[i];
            MemberBinding propInfo = MemberBinding.FindBinding(sPropertyName, GetType());

            if (propInfo == null)
            {
                throw new InvalidOperationException("Could not find a property named: " + sPropertyName + " in data object: " + GetType().Name);
            }

            object oPropertyValue = propInfo.Get(this);

            if (sPropertyName == "__n35e95f6b3088d21d0c0c8fa0")
            {
                //Exclude key attributes if the flag is set to true
                if (fExcludeKeyAttributes)
                {
                    oPropertyValue = null;
                }
            }

            if (oPropertyValue != null)
            {
                if (propInfo.ValueType.BaseType == typeof(System.Array))
                {
                    //This is an array
                    sEncodedValue += EncodeArray((object[])oPropertyValue, propInfo.Key);
                }
                else
                {
                    //This is a single value
                    string sAttributeName = propInfo.Key;
                    string sPrimitiveType = null;
                    string sStringValue = null;

                    if (propInfo.ValueType == typeof(DateTime))
                    {
                        sPrimitiveType = "datetime";
                        DateTime dtValue = (DateTime)oPropertyValue;
                        sStringValue = dtValue.ToString(StringTable.mn(1410794383), CultureInfo.InvariantCulture);
                    }
                    else if (propInfo.ValueType == typeof(int))
                    {
                        sPrimitiveType = "integer";
                        int iValue = (int)oPropertyValue;
                        sStringValue = iValue.ToString();
                    }
                    else if (propInfo.ValueType == typeof(string))
                    {
                        sPrimitiveType = "string";
                        sStringValue = ((string)oPropertyValue).ToString();
                    }
                    else if (propInfo.ValueType == typeof(Version))
                    {
                        sPrimitiveType = "string";
                        sStringValue = ((Version)oPropertyValue).ToString();
                    }
                    else if (propInfo.ValueType == typeof(bool))
                    {
                        if ((bool)oPropertyValue)
                        {
                            sPrimitiveType = "booleanTrue";
                            sStringValue = "true";
                        }
                        else
                        {
                            sPrimitiveType = "booleanFalse";
                            sStringValue = "false";
                        }
                    }
                    else
                    {
                        string sMsg = "Unknown primitive type, Class \"" + propInfo.ValueType.Name + "\" cannot be serialized to XML";

                        throw new InvalidOperationException(sMsg);
                    }

                    string myXmlResource;
                    myXmlResource = "__n1465767f3c9f2fdf5e5b096a55bb17eeb912b809472c14fc";

                    sEncodedValue += string.Format(myXmlResource, sAttributeName, StringTable.mn(1410796762), sPrimitiveType, sStringValue, sAttributeName);
                }
            }
        }

        return string.Format("{0}</{1}>", sEncodedValue, GetXmlEncodingName(this));
    }

    /// <summary>
    /// A helper method to retrieve the name of a type's associated XML element.
    /// </summary>
    /// <param name="oValue">An instance of an object to query.</param>
    /// <returns>The encode name of the XML element.</returns>
    private static string GetXmlEncodingName(object oValue)
    {
        return GetXmlEncodingName(oValue.GetType());
    }

    /// <summary>
    /// A helper method to retrieve the name of a type's associated XML element.
    /// </summary>
    /// <param name="type">The type to query.</param>
    /// <returns>The encode name of the XML element.</returns>
    private static string GetXmlEncodingName(Type type)
    {
        if (!TypeNames.ContainsKey(type))
        {
            object[] aoInfo = type.GetCustomAttributes(typeof(LookupNameAttribute), true);

            if (aoInfo.Length != 1)
            {
                throw new InvalidOperationException("Could not find LcObfuscationInfoAttribute attribute for type: ");
            }
            TypeNames.Add(type, ((LookupNameAttribute)aoInfo[0]).GetName());
        }

        return TypeNames[type];
    }

    /// <summary>
    /// A helper method to convert an XML-encoded array into its objects, sorted by their index.
    /// </summary>
    /// <param name="data">The XML data of the array.</param>
    /// <param name="elementType">The type of the array's elements.</param>
    /// <param name="app">An ILogWriter object.</param>
    /// <returns>The decoded objects.</returns>
    private static object[] DeserializeArray(string data, Type elementType, ILogWriter app)
    {
        XmlDocument doc = new XmlDocument();
        doc.XmlResolver = null;
        List<RecordBase> lstRecords = new List<RecordBase>();
        doc.LoadXml(data);

        foreach (XmlNode node in doc.ChildNodes[0].ChildNodes)
        {
            lstRecords.Add((RecordBase)Deserialize(node.OuterXml, app, elementType));
        }
        lstRecords.Sort(new SortOrderComparer());

        return lstRecords.ToArray();
    }

    /// <summary>
    /// A helper method to convert an array of objects into an XML encoded string representation.
    /// </summary>
    /// <param name="oObjects">The array to encode.</param>
    /// <param name="sAttributeName">The name of the attribute.</param>
    /// <returns>An XML-encoded representation of the array.</returns>
    private string EncodeArray(object[] oObjects, string sAttributeName)
    {
        string sEncodedValue = string.Format("<{0} {1}=\"{2}\">", sAttributeName, StringTable.mn(1410796762), StringTable.mn(1410796713));

        Dictionary<int, object> mapIndexToObject = new Dictionary<int, object>();
        List<int> arrKeys = new List<int>();
        MemberBinding prop;
        int key;

        foreach (object o in oObjects)
        {
            prop = MemberBinding.FindBinding("__n35e95f6b3088d21d0c0c8fa0", o.GetType());
            key = (int)prop.Get(o);

            arrKeys.Add(key);
            mapIndexToObject.Add(key, o);
        }
        arrKeys.Sort();

        foreach (int index in arrKeys)
        {
            object oObject = mapIndexToObject[index];
            sEncodedValue += ((RecordBase)oObject).Serialize();
        }

        return string.Format("{0}</{1}>", sEncodedValue, sAttributeName);
    }

    /// <summary>
    /// Converts the object's state into an XML representation.
    /// </summary>
    /// <returns>An XML string representation.</returns>
    public string Serialize()
    {
        return ToXml(false);
    }

    /// <summary>
    /// Initializes an object from an XML-encoded string representation.
    /// </summary>
    /// <param name="data">The XML data.</param>
    /// <param name="app">An ILogWriter object.</param>
    /// <param name="dataType">The type of object to initialize from the XML data.</param>
    /// <returns>An instance of the encoded object type.</returns>
    public static object Deserialize(string data, ILogWriter app, Type dataType)
    {
        XmlDocument doc = new XmlDocument();
        doc.XmlResolver = null;
        doc.LoadXml(data);

        return Deserialize(doc, app, dataType);
    }

    /// <summary>
    /// Determines whether an encoded object's digital signature matches what's contained in the encoded XML data.
    /// </summary>
    /// <returns>True if the signature matches, false otherwise.</returns>
    public virtual bool VerifySignature()
    {
        bool bRetVal = false;

        try
        {
            byte[] arrBuff = Convert.FromBase64String(Payload);
            AsymmetricKeyParameter key = GetPublicKey();
            OaepEncoding encoding = new OaepEncoding(new RsaEngine());
            IDigest digest = new Sha1Digest();
            byte[] arrHashedData = new byte[digest.GetDigestSize()];
            encoding.Init(false, key);
            byte[] arrResult = new byte[0];
            arrResult = encoding.ProcessBlock(arrBuff, 0, arrBuff.Length);
            string sFinalResult = System.Text.Encoding.ASCII.GetString(arrResult);
            string sComputedVerifier = string.Empty;

            byte[] arrBytesToHash = Encoding.ASCII.GetBytes(ToXml(true));
            digest.BlockUpdate(arrBytesToHash, 0, arrBytesToHash.Length);
            digest.DoFinal(arrHashedData, 0);

            foreach (byte b in arrHashedData)
            {
                sComputedVerifier += string.Format("{0:x2}", b);
            }

            //See if the two checksums compare
            bRetVal = (sComputedVerifier == sFinalResult);
        }
        catch (System.Exception e)
        {
            Host.WriteTrace(StringTable.mn(1410796868), new object[] { e.Message });
            Host.Write(e.StackTrace);
            bRetVal = false;
        }

        return bRetVal;
    }

    /// <summary>
    /// A helper method to produce a dictionary map of attribute and ID numbers to property names for a given object.
    /// </summary>
    /// <param name="oValue">The object to query.</param>
    /// <returns>A Dictionary instance that maps XML-ID numbers to string property names.</returns>
    private static Dictionary<int, string> GetPropertyAttributeMappingByID(object oValue)
    {
        Dictionary<int, string> mapAttributesToProperties = new Dictionary<int, string>();

        foreach (MemberBinding propInfo in MemberBinding.GetBindings(oValue.GetType()))
        {
            mapAttributesToProperties.Add(propInfo.Order, propInfo.Key);
        }

        return mapAttributesToProperties;
    }

    /// <summary>
    /// A helper method to find the member name that belongs to an ID.
    /// </summary>
    /// <param name="type">The type of object that this mapping will represent.</param>
    /// <param name="id">The id to query.</param>
    /// <returns>The string attribute name.</returns>
    private static string GetAttributeNameByID(Type type, int id)
    {
        string sAttributeName = null;

        foreach (MemberBinding propInfo in MemberBinding.GetBindings(type))
        {
            if (propInfo.Order == id)
            {
                sAttributeName = propInfo.MethodName;
                break;
            }
        }

        return sAttributeName;
    }

    /// <summary>
    /// A helper method to convert an XML document into the specified data type.
    /// </summary>
    /// <param name="doc">The XML document containing the XML data.</param>
    /// <param name="app">An instance of an ILogWriter object.</param>
    /// <param name="type">The type of object to load from the XML document.</param>
    /// <returns>The specified object type initialized from the XML document.</returns>
    private static object Deserialize(XmlDocument doc, ILogWriter app, Type type)
    {
        MemberBinding propInfo = null;
        string sPrimitiveType = null;
        XmlNode myXmlNode = null;
        string sXmlElementName = ("/" + GetXmlEncodingName(type) + "/");
        Type typeOfObject;
        RecordBase objDataType;
        Dictionary<int, string> mapAttributesToProperties;

        typeOfObject = type;
        Object[] oArgs = new Object[] { app };

        objDataType = (RecordBase)Activator.CreateInstance(typeOfObject, oArgs);

        mapAttributesToProperties = GetPropertyAttributeMappingByID(objDataType);

        foreach (int iAttributeID in mapAttributesToProperties.Keys)
        {
            myXmlNode = doc.SelectSingleNode((sXmlElementName + mapAttributesToProperties[iAttributeID]));
            if (myXmlNode != null)
            {
                sPrimitiveType = myXmlNode.Attributes[StringTable.mn(1410796762)].Value;

                propInfo = MemberBinding.FindBinding(mapAttributesToProperties[iAttributeID], type);
                if (propInfo == null)
                {
                    throw new InvalidOperationException("Could not find a property named \"" + GetAttributeNameByID(type, iAttributeID) + " in data object: " + type.Name);
                }

                if (sPrimitiveType == "string")
                {
                    if (propInfo.ValueType == typeof(System.Version))
                    {
                        propInfo.Set(objDataType, new Version(myXmlNode.InnerText));
                    }
                    else
                    {
                        propInfo.Set(objDataType, myXmlNode.InnerText);
                    }
                }
                else if (sPrimitiveType == "integer")
                {
                    propInfo.Set(objDataType, Int32.Parse(myXmlNode.InnerText));
                }
                else if (sPrimitiveType == "datetime")
                {
                    string sDateTime;
                    sDateTime = myXmlNode.InnerText.Replace(StringTable.mn(1410797014), StringTable.mn(1410797001));
                    propInfo.Set(objDataType, DateTime.Parse(sDateTime, CultureInfo.InvariantCulture).ToUniversalTime());
                }
                else if (sPrimitiveType == StringTable.mn(1410796713))
                {
                    object[] arrObjects;
                    Array arrTypedObjects;

                    arrObjects = DeserializeArray(myXmlNode.OuterXml, propInfo.ValueType.GetElementType(), app);
                    arrTypedObjects = Array.CreateInstance(propInfo.ValueType.GetElementType(), arrObjects.Length);

                    for (int i = 0; i < arrObjects.Length; i++)
                    {
                        arrTypedObjects.SetValue(arrObjects[i], i);
                    }

                    propInfo.Set(objDataType, arrTypedObjects);
                }
                else if (sPrimitiveType == "booleanTrue")
                {
                    propInfo.Set(objDataType, true);
                }
                else if (sPrimitiveType == "booleanFalse")
                {
                    propInfo.Set(objDataType, false);
                }
                else
                {
                    throw new InvalidOperationException("Detected unknown primitive type: \"" + sPrimitiveType + "\" cannot be serialized to XML");
                }
            }
        }

        return objDataType;
    }

    /// <summary>
    /// Retrieves the public key used for verifying the signature.
    /// </summary>
    /// <returns>Returns The public key.</returns>
    private AsymmetricKeyParameter GetPublicKey()
    {
        AsymmetricKeyParameter myKey;
        string sPublicKey = StringTable.mn(1410796952);

        using (StringReader myReader = new StringReader(sPublicKey))
        {
            myKey = (AsymmetricKeyParameter)new PemReader(myReader).ReadObject();
        }
        return myKey;
    }
}
