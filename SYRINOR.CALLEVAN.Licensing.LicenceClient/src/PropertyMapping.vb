Imports System.Reflection

''' <summary>
''' One value of a record: the getter and setter methods that carry the same ElementNameAttribute
''' (with an OrderAttribute), found by reflection. The method without parameters is the getter,
''' the one with a parameter the setter. Methods that share an element name share one mapping.
''' </summary>
Friend NotInheritable Class PropertyMapping

	Private _elementName As String
	Private _methodName As String
	Private _order As Integer
	Private _valueType As Type
	Private _getter As MethodInfo
	Private _setter As MethodInfo

	''' <summary>
	''' The mapping of the element name in the type, or Nothing when the type has no getter and
	''' setter for it.
	''' </summary>
	Friend Shared Function FindMapping(ByVal elementName As String, ByVal recordType As Type) As PropertyMapping
		For Each mapping As PropertyMapping In GetMappings(recordType)
			If (mapping._elementName = elementName AndAlso mapping._getter IsNot Nothing AndAlso mapping._setter IsNot Nothing) Then
				Return mapping
			End If
		Next
		Return Nothing
	End Function

	''' <summary>
	''' All mappings of the type.
	''' </summary>
	Friend Shared Function GetMappings(ByVal recordType As Type) As List(Of PropertyMapping)
		Dim mappings As New Dictionary(Of String, PropertyMapping)

		For Each method As MethodInfo In recordType.GetMethods(BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.FlattenHierarchy)
			Dim nameAttributes As Object() = method.GetCustomAttributes(GetType(ElementNameAttribute), True)
			Dim orderAttributes As Object() = method.GetCustomAttributes(GetType(OrderAttribute), True)

			If (nameAttributes.Length > 0 OrElse orderAttributes.Length > 0) Then
				Dim elementName As String = CType(nameAttributes(0), ElementNameAttribute).ElementName
				Dim mapping As PropertyMapping = Nothing
				If (Not mappings.TryGetValue(elementName, mapping)) Then
					mapping = New PropertyMapping()
					mapping._elementName = elementName
					mapping._methodName = method.Name
					mapping._order = CType(orderAttributes(0), OrderAttribute).Order
					mappings.Add(elementName, mapping)
				End If

				If (method.GetParameters().Length = 0) Then
					mapping._getter = method
					mapping._valueType = method.ReturnType
				Else
					mapping._setter = method
					mapping._valueType = method.GetParameters()(0).ParameterType
				End If
			End If
		Next

		Return New List(Of PropertyMapping)(mappings.Values)
	End Function

	''' <summary>The element name.</summary>
	Friend Function GetElementName() As String
		Return _elementName
	End Function

	''' <summary>The value of the record.</summary>
	Friend Function GetValue(ByVal record As Object) As Object
		Return _getter.Invoke(record, Nothing)
	End Function

	''' <summary>Sets the value of the record.</summary>
	Friend Sub SetValue(ByVal record As Object, ByVal value As Object)
		_setter.Invoke(record, New Object() {value})
	End Sub

	''' <summary>The value's type.</summary>
	Friend Function GetValueType() As Type
		Return _valueType
	End Function

	''' <summary>The order of the value in the record.</summary>
	Friend Function GetOrder() As Integer
		Return _order
	End Function

	''' <summary>The name of the first method found for the value.</summary>
	Friend Function GetMethodName() As String
		Return _methodName
	End Function

End Class
