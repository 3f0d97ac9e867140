/*
 * An attribute that holds a single string. The constructor sets it, GetName returns it and SetName
 * replaces it; the attribute has no other behaviour.
 */
using System;

using System.ComponentModel;
using System.Runtime.InteropServices;

[ComVisible(false), EditorBrowsable(EditorBrowsableState.Never)]
sealed class LookupNameAttribute : Attribute
{
    public LookupNameAttribute(string text)
    {
        myText = text;
    }
    public string GetName()
    {
        return myText;
    }
    public void SetName(string s)
    {
        myText = s;
    }
    string myText;

}
