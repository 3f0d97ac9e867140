/*
 * An attribute that holds a single integer. The constructor sets it, GetOrder returns it and
 * SetOrder replaces it; the attribute has no other behaviour.
 */
using System;
using System.ComponentModel;
using System.Runtime.InteropServices;

[EditorBrowsable(EditorBrowsableState.Never), ComVisible(false)]
sealed class OrderAttribute : Attribute
{
    public OrderAttribute(int order)
    {
        myOrder = order;
    }
    public int GetOrder()
    {
        return myOrder;
    }
    public void SetOrder(int order)
    {
        myOrder = order;
    }
    int myOrder;
}
