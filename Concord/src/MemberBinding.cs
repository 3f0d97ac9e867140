/*
 * Pairs getter and setter methods on a type by reflection, matching them through
 * LookupNameAttribute and OrderAttribute on public instance methods. A method with no parameters
 * becomes the getter for its lookup name, and a method with parameters becomes the setter, whose
 * first parameter type is stored as ValueType. FindBinding resolves one lookup name, demands both
 * halves, and caches the result per type and name. GetBindings lists every annotated name on a
 * type without caching and without requiring both halves. The attribute arrays both methods read
 * are cached per MethodInfo for the life of the process.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Reflection;
using System.Runtime.InteropServices;

[EditorBrowsable(EditorBrowsableState.Never)]
[ComVisible(false)]
internal sealed class MemberBinding
{
    #region Fields

    private string methodName;
    private string key;
    private int order;
    private Type valueType;
    private MethodInfo setter;
    private MethodInfo getter;
    /// <summary>
    /// Maps type, then lookup name, to a finished binding. An entry is added only after both a
    /// getter and a setter were found.
    /// </summary>
    private static Dictionary<Type, Dictionary<string, MemberBinding>> definitionCache;
    /// <summary>
    /// Attributes are read with inherit set to true, so inherited attributes count.
    /// </summary>
    private static Dictionary<MethodInfo, object[]> customAttributeCache;

    #endregion

    static MemberBinding()
    {
        MemberBinding.definitionCache = new Dictionary<Type, Dictionary<string, MemberBinding>>();
        MemberBinding.customAttributeCache = new Dictionary<MethodInfo, object[]>();
    }

    #region Constructors
    public MemberBinding()
    {
    }

    public MemberBinding(string l_key, string l_methodName, int l_order)
    {
        this.key = l_key;
        this.methodName = l_methodName;
        this.order = l_order;
    }
    #endregion

    #region Properties
    public string Key
    {
        get { return this.key; }
        set { this.key = value; }
    }

    public string MethodName
    {
        get { return this.methodName; }
        set { this.methodName = value; }
    }

    public int Order
    {
        get { return this.order; }
        set { this.order = value; }
    }

    public Type ValueType
    {
        get { return this.valueType; }
        set { this.valueType = value; }
    }
    #endregion

    #region Methods

    /// <summary>
    /// AssignSetter and AssignSetter2 both just replace the setter and leave ValueType unchanged.
    /// </summary>
    public void AssignSetter(MethodInfo method)
    {
        this.setter = method;
    }

    public void AssignSetter2(MethodInfo method)
    {
        this.setter = method;
    }

    /// <summary>
    /// Calls the getter on o with no arguments. Exceptions thrown inside it reach the caller
    /// wrapped in TargetInvocationException.
    /// </summary>
    public object Get(object o)
    {
        if (o == null)
        {
            throw new ArgumentNullException("o");
        }
        if (this.getter == null)
        {
            throw new InvalidOperationException("This type does not have a getter method to invoke");
        }
        return this.getter.Invoke(o, null);
    }

    /// <summary>
    /// Passes returnedState as the single argument; a value whose type does not fit ValueType makes
    /// Invoke throw ArgumentException.
    /// </summary>
    public void Set(object o, object returnedState)
    {
        if (o == null)
        {
            throw new ArgumentNullException("o");
        }
        if (this.setter == null)
        {
            throw new InvalidOperationException("This type does not have a setter method to invoke");
        }
        this.setter.Invoke(o, new[] { returnedState });
    }

    public static MemberBinding FindBinding(string description, Type tipe)
    {
        MemberBinding retVal = new MemberBinding();
        string methodName = null;
        int priority = -1;
        // A cache hit returns the shared instance, so changing its properties changes what later
        // callers get.
        if (MemberBinding.definitionCache.ContainsKey(tipe) && MemberBinding.definitionCache[tipe].ContainsKey(description))
        {
            retVal = MemberBinding.definitionCache[tipe][description];
        }
        else
        {
            // Inherited public instance methods are included, so a base class can supply either
            // half.
            foreach (MethodInfo methodInfo in
                                                                                    tipe.GetMethods(
                                                                                            BindingFlags.Public |
                                                                                            BindingFlags.Instance |
                                                                                            BindingFlags.FlattenHierarchy)
                                                                            )
            {
                methodName = null;
                priority = -1;
                // Stops reading a method's attributes once both a name and an order have been
                // seen.
                foreach (object attribute in MemberBinding.GetCustomAttributesCached(methodInfo))
                {
                    if (attribute.GetType() == typeof(LookupNameAttribute))
                    {
                        methodName = ((LookupNameAttribute)attribute).GetName();
                    }
                    if (attribute.GetType() == typeof(OrderAttribute))
                    {
                        priority = ((OrderAttribute)attribute).GetOrder();
                    }
                    if (methodName != null && priority != -1)
                    {
                        break;
                    }
                }
                // Only methods whose lookup name equals description count. A matching name without
                // an order throws at once, before the other half is looked for.
                if (methodName != null && methodName == description)
                {
                    if (methodName != null && priority == -1)
                    {
                        throw new InvalidOperationException(
                            "All methods annotated with InvocationDescription we defined must also be annotated with an InvocationPriority (AP1)");
                    }
                    // Zero parameters marks a getter, and one or more marks a setter. MethodName,
                    // Order and Key are overwritten by each matching method, so they come from
                    // whichever method matched last.
                    if (methodInfo.GetParameters().Length == 0)
                    {
                        retVal.getter = methodInfo;
                    }
                    else
                    {
                        retVal.setter = methodInfo;
                        retVal.ValueType = methodInfo.GetParameters()[0].ParameterType;
                    }
                    retVal.MethodName = methodInfo.Name;
                    retVal.Order = priority;
                    retVal.Key = methodName;

                    // Scanning stops once both halves exist, so later methods with the same lookup
                    // name are ignored.
                    if (retVal.getter != null && retVal.setter != null)
                    {
                        break;
                    }
                }
            }
            // A missing half throws and nothing is cached, so the next call for this name scans
            // the type again.
            if (retVal.getter == null)
            {
                string message = "Could not find a getter for method name: " + description +
                       " using the method invocation priority," + methodName + " on the type";
                throw new InvalidOperationException(message);
            }

            if (retVal.setter== null)
            {
                string message = "Could not find a setter for method name: " + description +
                                 " using the method invocation priority," + methodName + " on the type";
                throw new InvalidOperationException(message);
            }
            if (!MemberBinding.definitionCache.ContainsKey(tipe))
            {
                MemberBinding.definitionCache.Add(tipe, new Dictionary<string, MemberBinding>());
            }
            MemberBinding.definitionCache[tipe][description] = retVal;                              
        }
        return retVal;
    }

    /// <summary>
    /// Groups annotated methods by lookup name. The first method seen for a name sets MethodName
    /// and Order; later ones only fill in or replace the getter or setter. An entry may lack either
    /// half. The list follows the internal dictionary's order, not Order.
    /// </summary>
    public static IList<MemberBinding> GetBindings(Type tipe)
    {
        MemberBinding methodConfiguration = null;
        string methodName = null;
        int priority = -1;
        Dictionary<string, MemberBinding> retValMap = new Dictionary<string, MemberBinding>();
        IList<MemberBinding> retVal = null;
        foreach (MethodInfo methodInfo in
                                                                            tipe.GetMethods(
                                                                                    BindingFlags.Public |
                                                                                    BindingFlags.Instance |
                                                                                    BindingFlags.FlattenHierarchy)
                                                                    )
        {
            methodName = null;
            priority = -1;
            foreach (object attribute in MemberBinding.GetCustomAttributesCached(methodInfo))
            {
                if (attribute.GetType() == typeof(LookupNameAttribute))
                {
                    methodName = ((LookupNameAttribute)attribute).GetName();
                }
                if (attribute.GetType() == typeof(OrderAttribute))
                {
                    priority = ((OrderAttribute)attribute).GetOrder();
                }
                if (methodName != null && priority != -1)
                {
                    break;
                }
            }
            // Either attribute alone is an error: a name without an order throws AP1, and an order
            // without a name throws AP2. FindBinding, by contrast, checks only methods whose name
            // matches.
            if (methodName != null || priority != -1)
            {
                if (priority == -1)
                {
                    throw new InvalidOperationException(
                        "All methods annotated with InvocationDescription we defined must also be annotated with an InvocationPriority (AP1)");
                }
                if (methodName == null)
                {
                    throw new InvalidOperationException(
                        "All methods annotated with InvocationPriority we defined must also be annotated with an InvocationDescription (AP2)");
                }
                methodConfiguration = null;
                if (retValMap.ContainsKey(methodName))
                {
                    methodConfiguration = retValMap[methodName];
                }
                else
                {
                    methodConfiguration = new MemberBinding(methodName, methodInfo.Name, priority);
                    retValMap.Add(methodName, methodConfiguration);
                }

                if (methodInfo.GetParameters().Length == 0)
                {
                    methodConfiguration.getter = methodInfo;
                }
                else
                {
                    methodConfiguration.setter = methodInfo;
                    methodConfiguration.ValueType = methodInfo.GetParameters()[0].ParameterType;
                }
            }
        }
        retVal = new List<MemberBinding>();
        foreach (MemberBinding memberBinding in retValMap.Values)
        {
            retVal.Add(memberBinding);
        }
        return retVal;
    }

    /// <summary>
    /// Reads each method's attributes once, and every caller then gets the same array instance.
    /// </summary>
    private static object[] GetCustomAttributesCached(MethodInfo methodInfo)
    {
        if (!MemberBinding.customAttributeCache.ContainsKey(methodInfo))
        {
            MemberBinding.customAttributeCache.Add(methodInfo, methodInfo.GetCustomAttributes(true));
        }
        return MemberBinding.customAttributeCache[methodInfo];
    }

    #endregion
}
