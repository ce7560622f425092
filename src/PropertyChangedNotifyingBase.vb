Imports System.ComponentModel
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Text

''' <summary>
''' A base class that implements <see cref="INotifyPropertyChanged"/> and is more reflection-driven, reducing the amount of repetitive code.
''' </summary>
''' <remarks>
'''   <para>Derived classes should typically not use private fields, in favor of relying exclusively on Properties.</para>
'''   <para>
'''     Derived classes should typically define a Property as follows:<code>
'''&lt;DefaultValue("MyDefaultPropertyValue")&gt;
'''Public Property MyProperty As String
'''  Get
'''    Return GetValue(Of String)()
'''  End Get
'''  Set(value As String)
'''    SetValue(value, True)
'''  End Set
'''End Property
'''</code>
'''   </para>
'''   <para><b>Important</b>: If a property uses any other Property getters and/or setters in its own getters and setters, then instead of calling <see cref="GetValue(String)"/> or <see cref="SetValue"/> say, the parameterless overloads of those methods should be forced to specify the Property Name in the form of the <see cref="String"/> literal which exactly matches the name of the Property as in the code example above.</para>
''' </remarks>
Public MustInherit Class PropertyChangedNotifyingBase
  Implements INotifyPropertyChanged

#Region "Nested Class(es)"
  ''' <summary>
  ''' Only ResetAllPropertiesToDefafaultValue honours this mark. ResetPropertyToDefaultValue still
  ''' resets the property, also when it is reached through a ResetAlso link.
  ''' </summary>
  <AttributeUsage(AttributeTargets.Property, AllowMultiple:=False, Inherited:=True)>
  Protected Class ExcludeFromResetToDefaultValueAttribute
    Inherits Attribute
  End Class

  ''' <summary>
  ''' When calling <see cref="PropertyChangedNotifyingBase.ResetPropertyToDefaultValue"/> on a particular Property, this Attribute defines other Properties that should also be Reset by that call.
  ''' </summary>
  <AttributeUsage(AttributeTargets.Property, AllowMultiple:=True, Inherited:=True)>
  Protected Class ResetAlsoAttribute
    Inherits Attribute

    Public Sub New(ByVal propertyName_p As String)
      ' The name is not checked against existing properties; an unknown name is skipped when the
      ' reset runs.
      Me.PropertyName = propertyName_p
    End Sub

    Public Property PropertyName As String

  End Class

  Public NotInheritable Class ToStringSettingsAttribute
    Inherits Attribute
    Public Sub New()
      Me.Label = Nothing
    End Sub

    ''' <summary>
    ''' Label stays Nothing here, so the property name is used.
    ''' </summary>
    Public Sub New(ByVal exclude As Boolean, Optional ByVal includeDefaultValue As Boolean = False)
      Me.Exclude = exclude
      Me.IncludeDefaultValue = includeDefaultValue
    End Sub

    Public Sub New(ByVal label As String, Optional ByVal exclude As Boolean = False, Optional ByVal includeDefaultValue As Boolean = False)
      Me.Label = label
      Me.Exclude = exclude
      Me.IncludeDefaultValue = includeDefaultValue
    End Sub

    ''' <summary>
    ''' Nothing means the property name is used as the label; an empty String writes the value with
    ''' no label.
    ''' </summary>
    Public Property Label As String
    Public Property IncludeDefaultValue As Boolean = False
    Public Property Exclude As Boolean = False
    ''' <summary>
    ''' Values longer than this are cut; with 10, "Hello World!" becomes "Hello Worl".
    ''' </summary>
    Public Property MaxValueStringLength As Integer = 10
  End Class

  ''' <summary>
  ''' An object holding the OldValue and NewValue of a Property Value Change Event.
  ''' </summary>
  Public Class PropertyValueChangedEventArgs
    Inherits PropertyChangedEventArgs

    Public Sub New(ByVal propertyName As String, ByVal oldValue As Object, ByVal newValue As Object)
      MyBase.New(propertyName)
      Me.OldValue = oldValue
      Me.NewValue = newValue
    End Sub

    Public Property OldValue As Object
    Public Property NewValue As Object

  End Class

  ''' <summary>
  ''' An object holding the PropertyName and current Value of the Property being read in a Property Value Read Event.
  ''' </summary>
  Public Class ValueGetEventArgs
    Inherits CancelEventArgs

    Public Sub New()
    End Sub

    Public Property PropertyName As String
    Public Property Value As Object

  End Class

  ''' <summary>
  ''' An object holding the PropertyName, OldValue and NewValue of a Property Value Set Event.
  ''' </summary>
  ''' <remarks>Allows canceling the Set action, or changing the NewValue before it gets set, see <see cref="PropertyChangedNotifyingBase.OnPropertyValueSet"/>.</remarks>
  Public Class ValueSetEventArgs
    Inherits CancelEventArgs

    Public Sub New()
    End Sub

    Public Property PropertyName As String
    Public Property OldValue As Object
    Public Property NewValue As Object

  End Class

#End Region

  ''' <summary>
  ''' Holds the current value of each Property for which the Value has ever been Set.
  ''' </summary>
  Private ReadOnly propertyValues As New Dictionary(Of String, Object)

  ''' <summary>
  ''' Holds the names of the Properties that <see cref="ResetPropertyToDefaultValue"/> is resetting right now.
  ''' </summary>
  Private ReadOnly propertiesBeingReset As New HashSet(Of String)

#Region "Default Values"
  ''' <summary>
  ''' This (<c>"1900-01-01T00:00:00"</c>) can be used in a <see cref="DefaultValueAttribute"/> to specify a "relative" <see cref="System.DateTime">Date</see> Default Value of 'Today', see implementation of <see cref="GetDefaultValueFromPropertyAttribute"/>.
  ''' </summary>
  Protected Const DefaultDateValueToday As String = "1900-01-01T00:00:00"

  ''' <summary>
  ''' This (<c>"1899-12-31T00:00:00"</c>) can be used in a <see cref="DefaultValueAttribute"/> to specify a "relative" <see cref="System.DateTime">Date</see> Default Value of "Today - 1Day", see implementation of <see cref="GetDefaultValueFromPropertyAttribute"/>.
  ''' </summary>
  Protected Const DefaultDateValueYesterday As String = "1899-12-31T00:00:00"

  ''' <summary>
  ''' This (<c>"1900-01-02T00:00:00"</c>) can be used in a <see cref="DefaultValueAttribute"/> to specify a "relative" <see cref="System.DateTime">Date</see> Default Value of "Today + 1Day", see implementation of <see cref="GetDefaultValueFromPropertyAttribute"/>.
  ''' </summary>
  Protected Const DefaultDateValueTomorrow As String = "1900-01-02T00:00:00"
#End Region

#Region "Property Detail Store and its properties, methods"
#Region "Nested Structure"
  Private Structure PropertyDetails
    Public Property PropertyInfo As PropertyInfo
    Public Property DefaultValue As Object
    Public Property ResetAlsoPropertyNames As List(Of String)
    Public Property ExcludeFromResetAll As Boolean
    Public Property ToStringSettings As ToStringSettingsAttribute
  End Structure
#End Region
  ''' <summary>
  ''' Holds details of this class's properties.
  ''' </summary>
  Private ReadOnly propertyDetailStore As New Dictionary(Of String, PropertyDetails)

  Protected Sub New()
    InitializePropertyDetails()
  End Sub

  ''' <summary>
  ''' Reflects over this class and populates <see cref="propertyDetailStore"/> with the <see cref="PropertyDetails"/>, defined as <see cref="System.Attribute">Attributes</see>, of each public Property being exposed by this class or by derived classes.
  ''' </summary>
  Private Sub InitializePropertyDetails()

    propertyDetailStore.Clear()
    ' Me.GetType is the runtime type, so properties declared by derived classes are included even
    ' though this runs in the base constructor. Every public instance property is listed, also
    ' those not backed by GetValue and SetValue.
    Dim propertiesInfo As PropertyInfo() = Me.GetType.GetProperties(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.GetProperty)
    For Each propInfo As PropertyInfo In propertiesInfo
      Dim propName = propInfo.Name
      ' Defaults are worked out once, here in the constructor, so a relative date default such as
      ' Today keeps the date on which the instance was built, also when a reset restores it later.
      Dim defaultValue = Me.GetDefaultValueFromPropertyAttribute(propInfo)
      ' The names are copied into a List so the attributes are read only once per property.
      Dim resetAlsoPropertyNames As New List(Of String)(Me.GetResetAlsoPropertyNames(propInfo))
      Dim excudeFromResetAll = Me.GetExcludeFromResetAllFromPropertyAttribute(propInfo)
      Dim toStringSettings = Me.GetToStringSettingsFromPropertyAttribute(propInfo)

      ' Dictionary.Add throws if two public properties have the same name.
      propertyDetailStore.Add(propName,
                              New PropertyDetails() With
                              {
                                .PropertyInfo = propInfo, .DefaultValue = defaultValue, .ResetAlsoPropertyNames = resetAlsoPropertyNames, .ExcludeFromResetAll = excudeFromResetAll, .ToStringSettings = toStringSettings
                              })
    Next

  End Sub

  ''' <summary>
  ''' Returns the <see cref="DefaultValueAttribute">Default value</see> specified for a particular <seealso cref="PropertyInfo">Property</seealso>.
  ''' </summary>
  ''' <returns>
  ''' If a <see cref="DefaultValueAttribute"/> is specified for the <c><paramref name="propertyInfo"/></c>, then the <see cref="DefaultValueAttribute.Value"/> is returned, converted to the <see cref="PropertyInfo.PropertyType"/> where possible (otherwise as is).
  ''' Otherwise the first value is returned for an Enumeration, <see cref="Activator.CreateInstance(Type)"/> is used for other primitive Value Types, and <c>Nothing</c> for all other Types.
  ''' </returns>
  <DebuggerStepThrough>
  Private Function GetDefaultValueFromPropertyAttribute(propertyInfo As PropertyInfo) As Object

    ' Only the first DefaultValueAttribute found is used.
    Dim attributeArray() As Object = propertyInfo.GetCustomAttributes(GetType(DefaultValueAttribute), inherit:=False)
    If attributeArray.Length > 0 Then
      Dim defaultValueAttribute As DefaultValueAttribute = Nothing
      If CTypeTry(attributeArray(0), defaultValueAttribute) Then
        ' The attribute must already hold a DateTime, for example one built from GetType(DateTime)
        ' and one of the constants above, for the relative dates to be recognised. A String
        ' default goes to the conversion branch and becomes an absolute date.
        If propertyInfo.PropertyType Is GetType(DateTime) And TypeOf defaultValueAttribute.Value Is DateTime Then
          'In this case, also accomodate special Default date values ('dark dates') of an odd sort:
          Dim dDateTime = CDate(defaultValueAttribute.Value)

          Select Case dDateTime
            Case CDate(DefaultDateValueToday)
              Return DateTime.Today
            Case CDate(DefaultDateValueYesterday)
              Return DateTime.Today.AddDays(-1)
            Case CDate(DefaultDateValueTomorrow)
              Return DateTime.Today.AddDays(1)
            Case Else  'E.g., the DateTime DefaultValue specified may not be '1900-01-01 Today', '1899-12-31 Yesterday' or '1900-01-02 Tomorrow', in which case the dDateTme value is returned as is.
              Return dDateTime
          End Select
        Else
          'Property Type is other than DateTime or the Default Value is not a DateTime:
          Try
            If propertyInfo.PropertyType.IsEnum Then
              ' A String or other non-integral Value makes Enum.ToObject throw, and the catch
              ' below then returns the raw Value.
              Return [Enum].ToObject(propertyInfo.PropertyType, defaultValueAttribute.Value)
            Else
              ' For example, DefaultValue("5") on an Integer property gives 5. Nullable and other
              ' types that ChangeType cannot target end in the catch.
              Return Convert.ChangeType(defaultValueAttribute.Value, propertyInfo.PropertyType)
            End If
          Catch ex As Exception
            'If the conversion fails, the Default Value is returned as specified in the Attribute.
            Return defaultValueAttribute.Value
          End Try
        End If
      End If
    End If

    ' Naive fallback! Exception avoidance here at the cost of run-time performance.
    Dim defVal As Object

    If propertyInfo.PropertyType.IsEnum Then
      ' Enum.GetValues sorts by the unsigned magnitude of the values, so for an enum declared as A
      ' = 5, B = 1 this gives B rather than the first member declared. An enum with no members
      ' makes GetValue(0) throw.
      defVal = [Enum].GetValues(propertyInfo.PropertyType).GetValue(0)
    ElseIf propertyInfo.PropertyType.IsPrimitive Then
      defVal = Activator.CreateInstance(propertyInfo.PropertyType) 'Returns default(Boolean):False, default(T):'0' etc.
    Else
      defVal = Nothing
    End If

    Return defVal

  End Function

  ''' <summary>
  ''' Returns <see cref="System.Boolean"/> to indicate whether or not a particular <paramref name="propertyInfo">Property</paramref> is flagged to be skipped when <see cref="ResetAllPropertiesToDefafaultValue">Resetting all properties</see> of this <see cref="System.Object">Instance</see> to their <see cref="DefaultValueAttribute">Defaults</see>.
  ''' </summary>
  Private Function GetExcludeFromResetAllFromPropertyAttribute(propertyInfo As PropertyInfo) As Boolean
    Return propertyInfo.GetCustomAttributes(GetType(ExcludeFromResetToDefaultValueAttribute), inherit:=False).Length > 0
  End Function

  ''' <summary>
  ''' Returns the <see cref="ToStringSettingsAttribute"/> specified for a particular <paramref name="propertyInfo">Property</paramref>.
  ''' <para>If no <see cref="ToStringSettingsAttribute"/> is specified for the Property, it returns a newly instantiated <see cref="ToStringSettingsAttribute"/> object.</para>
  ''' </summary>
  Private Function GetToStringSettingsFromPropertyAttribute(propertyInfo As PropertyInfo) As ToStringSettingsAttribute
    Dim toStringSettings As New ToStringSettingsAttribute()
    Dim attributeArray() As Object = propertyInfo.GetCustomAttributes(GetType(ToStringSettingsAttribute), inherit:=False)

    If attributeArray.Length > 0 Then
      Return DirectCast(attributeArray(0), ToStringSettingsAttribute)
    Else
      Return toStringSettings
    End If

  End Function

  ''' <summary>
  ''' Returns the Property Names given by the <see cref="ResetAlsoAttribute"/>s specified for a particular <paramref name="propertyInfo">Property</paramref>.
  ''' </summary>
  Private Iterator Function GetResetAlsoPropertyNames(propertyInfo As PropertyInfo) As IEnumerable(Of String)
    For Each resetAlso As ResetAlsoAttribute In propertyInfo.GetCustomAttributes(GetType(ResetAlsoAttribute), inherit:=False)
      Yield resetAlso.PropertyName
    Next
  End Function
#End Region

#Region "ToString/Reset etc. Methods"

  ''' <summary>
  ''' Returns user-defined Type <c><typeparamref name="TValue"/></c> of the <see cref="DefaultValueAttribute.Value">Default Value</see> of a given Property.
  ''' </summary>
  Protected Function GetDefaultValue(Of TValue)(propertyName As String) As TValue
    Dim defaultValue As TValue = Nothing
    Dim propertyDetails As PropertyDetails = Nothing
    ' An unknown name gives default(TValue).
    Return If(propertyDetailStore.TryGetValue(propertyName, propertyDetails), CTypeTryDefault(propertyDetails.DefaultValue, defaultValue), defaultValue)
  End Function

  ''' <summary>
  ''' Returns the <see cref="PropertyDetails"/> of the Property with Name <c><paramref name="propertyName"></paramref></c> <see langword="As"/> <see cref="PropertyDetails"/> <see langword="Structure"/>.
  ''' </summary>
  Private Function GetPropertyDetails(propertyName As String) As PropertyDetails
    ' An unknown name gives the default structure: no PropertyInfo, Nothing as the default,
    ' Nothing instead of a ResetAlso list, and no ToString settings.
    If propertyDetailStore.ContainsKey(propertyName) Then Return propertyDetailStore.Item(propertyName)
    Return Nothing
  End Function

#End Region

#Region "Notifying Value GET"
  ''' <summary>
  ''' Occurs when <see cref="GetValue"/> reads a Property whose Value has not been explicitly set, allowing the Value being returned to be replaced.
  ''' </summary>
  Public Event PropertyValueGet(sender As Object, e As ValueGetEventArgs)

  ''' <summary>
  ''' Triggers the <see cref="PropertyValueGet">PropertyValueGet Event</see>.
  ''' <para>To alter the behaviour of <see cref="GetValue"/>, a derived class may override (note <c>'Overridable'</c> as opposed to <c>MustOverride</c>) this Sub, taking care to call <c>MyBase.OnPropertyValueGet(...)</c>.</para>
  ''' </summary>
  ''' <remarks>This method involves type conversions and other overhead that can be avoided if these logical themes are not required.</remarks>
  Protected Overridable Sub OnPropertyValueGet(propertyName As String, ByRef value As Object)
    ' PropertyValueGetEvent is the hidden backing field VB creates for the event, and it is
    ' Nothing while no handler is attached.
    If Not PropertyValueGetEvent Is Nothing Then
      Dim valueGetEventArgs = New ValueGetEventArgs() With {.PropertyName = propertyName, .Value = value}
      RaiseEvent PropertyValueGet(Me, valueGetEventArgs)  'The value of the Property being read here can now be 'set' to some other value (eg. a proxy value) before being returned to the caller using <valueGetEventArgs.Value>. 
      value = valueGetEventArgs.Value
    End If
  End Sub
#End Region

#Region "Property GET"
  ''' <summary>
  ''' Returns the Value of the Property which has the name <c><paramref name="propertyName"/></c> as a <see cref="String"/>, see <see cref="GetValue(Of TValue)"/>.
  ''' </summary>
  Protected Function GetValue(<CallerMemberName> Optional propertyName As String = "") As String
    Return Me.GetValue(Of String)(propertyName)
  End Function

  ''' <summary>
  ''' To be called by a <see cref="PropertyInfo"/> Getter, this Function returns a user-defined Type <c><typeparamref name="TValue"/></c> of the Value of the Property which has the name <c><paramref name="propertyName"/></c>, as specified or implied.
  ''' <para>If no value is explicitly set using <see cref="SetValue"/>, that Property's <see cref="DefaultValueAttribute">Default Value</see>, if any, or else a <c>default(T)</c> is returned.</para>
  ''' <para>This method conforms to the <see cref="PropertyValueGet"/> Event.</para>
  ''' </summary>
  ''' <remarks>This method is designed also NOT to raise the <see cref="System.ComponentModel.INotifyPropertyChanged.PropertyChanged"/> Event.</remarks>
  Protected Function GetValue(Of TValue)(<CallerMemberName> Optional propertyName As String = "") As TValue
    Dim getValueHolder As Object = Nothing

    Dim typedValue = GetDefaultValue(Of TValue)(propertyName)
    ' The PropertyValueGet event is raised only while the property has never been set. Once
    ' SetValue or a reset has stored a value, handlers are no longer asked.
    If propertyValues.TryGetValue(propertyName, getValueHolder) Then
      'If someone is trying to explicitly set the Value using SetValue earlier, pick it up from the field with key = <propertyName>:

      Dim typeOfTValue = GetType(TValue)
      If typeOfTValue.IsEnum Then
        ' Enum.ToObject needs an integral or enum value, so a stored Nothing or String makes it
        ' throw rather than fall back.
        Return CType([Enum].ToObject(typeOfTValue, getValueHolder), TValue)
      ElseIf CTypeTry(getValueHolder, typedValue) Then
        Return typedValue
      Else
        Try
          Return CType(Convert.ChangeType(getValueHolder, typeOfTValue), TValue)
        Catch ex As Exception
          ' Nothing here becomes default(TValue).
          Return Nothing
        End Try
      End If
    Else
      'If such a field does not exist, get the 'relative' Value using a proxy with the above Property Name:

      Me.OnPropertyValueGet(propertyName, typedValue)
      ' This is the default, or the value a PropertyValueGet handler put in its place.
      Return typedValue
    End If

  End Function
#End Region

#Region "Notifying Value SET"
  ''' <summary>
  ''' Raised by <see cref="SetValue"/> before the Value of a Property is stored.
  ''' <para>A handler may change <see cref="ValueSetEventArgs.NewValue"/> to alter the Value being stored, or set <see cref="CancelEventArgs.Cancel"/> to <c>True</c> to keep the Value from being stored. See <see cref="ValueSetEventArgs"/>.</para>
  ''' </summary>
  Public Event PropertyValueSet(sender As Object, e As ValueSetEventArgs)

  ''' <summary>
  ''' Raises (i.e. triggers) the <see cref="PropertyValueSet">PropertyValueSet Event</see>.
  ''' <para>To alter or block the behaviour of <see cref="SetValue"/>, a derived class may override (note <c>'Overridable'</c> as opposed to <c>MustOverride</c>) this Sub, taking care to call <c>MyBase.OnPropertyValueSet(...)</c>.</para>
  ''' <para>It is also just as well (and perhaps better) to just declare a handler for the <see cref="PropertyValueSet"/> Event.</para>
  ''' </summary>
  ''' <remarks>This method involves type conversions and other overhead that can be avoided if these logical themes are not required.</remarks>
  Protected Overridable Sub OnPropertyValueSet(propertyName As String, oldValue As Object, ByRef newValue As Object, ByRef cancelSet As Boolean)
    ' Without handlers, cancelSet and newValue are left as the caller passed them; SetValue starts
    ' cancelSet as False.
    If Not PropertyValueSetEvent Is Nothing Then
      Dim valueSetEventArgs = New ValueSetEventArgs() With {.PropertyName = propertyName, .OldValue = oldValue, .NewValue = newValue}
      RaiseEvent PropertyValueSet(Me, valueSetEventArgs)

      'Now assign the new value to be stored and reassign the "CancelSet" indicator:
      newValue = valueSetEventArgs.NewValue
      cancelSet = valueSetEventArgs.Cancel
    End If
  End Sub
#End Region

  ''' <summary>
  ''' Adds a new Key/Value pair to <see cref="propertyValues">CurrentPropertyValues</see> if the Key is Not present, else replaces the Value with the one provided.
  ''' </summary>
  Private Sub PropertyValueAddOrUpdate(propertyName As String, value As Object)
    If propertyValues.ContainsKey(propertyName) Then
      propertyValues.Item(propertyName) = value  'Update current property value
    Else
      propertyValues.Add(propertyName, value)
    End If
  End Sub

  ''' <summary>
  ''' Resets the Value of a Property named <paramref name="propertyName"/> to the Default Value by calling <see cref="SetValue">SetValue(<see cref="DefaultValueAttribute.Value">DefaultValueAttribute.Value</see>, <see langword="True"/>, <paramref name="propertyName"/>)</see>, then resets the Properties named by its <see cref="ResetAlsoAttribute"/>s.
  ''' </summary>
  Public Sub ResetPropertyToDefaultValue(propertyName As String)
    Dim propertyDetails As PropertyDetails = Nothing
    ' Unknown names are ignored without error, and so is a property already being reset, so
    ' ResetAlso links that lead back to it end there.
    If propertyDetailStore.TryGetValue(propertyName, propertyDetails) AndAlso propertiesBeingReset.Add(propertyName) Then
      Try
        Me.SetValue(propertyDetails.DefaultValue, forcePropertyChangedEvent:=True, propertyName:=propertyName)
        ' Linked properties are reset after this one, recursively, and each raises its own events.
        For Each otherPropertyName In propertyDetails.ResetAlsoPropertyNames
          Me.ResetPropertyToDefaultValue(otherPropertyName)
        Next
      Finally
        propertiesBeingReset.Remove(propertyName)
      End Try
    End If
  End Sub

  ''' <summary>
  ''' Resets every public Property that is not marked with <see cref="ExcludeFromResetToDefaultValueAttribute"/> to its <see cref="DefaultValueAttribute.Value">Default value</see>.
  ''' </summary>
  ''' <remarks>For each Property, the <see cref="DefaultValueAttribute.Value">Default value</see> is passed to the <see cref="PropertyChangedNotifyingBase.SetValue">SetValue</see> method.</remarks>
  Public Sub ResetAllPropertiesToDefafaultValue()
    For Each kvp In propertyDetailStore
      If kvp.Value.ExcludeFromResetAll = False Then
        ' SetValue writes the value store directly, so the property's own setter is not run.
        ' ResetAlso links are not followed here.
        Me.SetValue(kvp.Value.DefaultValue, forcePropertyChangedEvent:=True, kvp.Key)
      End If
    Next
  End Sub

#Region "Notifying Property SET"
  ''' <summary>
  ''' To be called by a <see cref="PropertyInfo"/> Setter, this method sets the passed Value <c><paramref name="newValue"/></c> as the Current Value of the Property which has the name <c><paramref name="propertyName"/></c>, specified or implied.
  ''' <para>If the Property was never set before, its <see cref="DefaultValueAttribute.Value"/>, if any, is taken as the Old Value.</para>
  ''' <para>The change events are raised when the stored Value differs from the Old Value, or when <paramref name="forcePropertyChangedEvent"/> is True.</para>
  ''' </summary>
  ''' <remarks>This method conforms to the <seealso cref="PropertyValueSet"/> Event.</remarks>
  Protected Sub SetValue(newValue As Object, Optional forcePropertyChangedEvent As Boolean = False, <CallerMemberName> Optional propertyName As String = "")
    Dim oldValue As Object = Nothing
    If Not propertyValues.TryGetValue(propertyName, oldValue) Then ' If the Value of the property was never set earlier, attempt to retrieve the 'Default' value set in the Attributes
      Dim propertyDetails = Me.GetPropertyDetails(propertyName)
      ' For an unknown name, the empty PropertyDetails gives Nothing as the old value.
      oldValue = propertyDetails.DefaultValue
    End If

    Dim cancelSet As Boolean
    ' A handler may replace newValue here, and the replaced value is the one stored and compared
    ' below. When a handler cancels, nothing is stored and no change event is raised.
    Me.OnPropertyValueSet(propertyName, oldValue, newValue, cancelSet)
    If cancelSet = False Then
      'If Value being set is valid.... 

      'Update (or Add): 
      PropertyValueAddOrUpdate(propertyName, newValue)

      'Raise the Value changed event if a) explicitly requested, or b) the value changed.. 
      If Not Object.Equals(oldValue, newValue) Or forcePropertyChangedEvent Then
        Me.OnPropertyValueChanged(propertyName, oldValue, newValue, forcePropertyChangedEvent)
      End If
    End If
  End Sub

#End Region

#Region "Notifying Property Changed"
  ''' <summary>
  ''' Occurs after the Value of a Property has been stored by <see cref="SetValue">SetValue</see> and differs from its previous Value, providing both the Old and the New Value.
  ''' </summary>
  Public Event PropertyValueChanged(sender As Object, e As PropertyValueChangedEventArgs)

  Protected Sub OnPropertyValueChanged(ByVal propertyName As String, ByVal oldValue As Object, ByVal newValue As Object, Optional ByVal raiseEvenIfValueNotChanged As Boolean = False)
    ' Each event is raised only if it has handlers, and PropertyChanged goes first.
    If raiseEvenIfValueNotChanged OrElse (Not Object.Equals(oldValue, newValue)) Then
      If Not Me.PropertyChangedEvent Is Nothing Then
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
      End If
      If Not Me.PropertyValueChangedEvent Is Nothing Then
        RaiseEvent PropertyValueChanged(Me, New PropertyValueChangedEventArgs(propertyName, oldValue, newValue))
      End If
    End If
  End Sub

  ''' <summary>
  ''' Call this Method to raise the <see cref="PropertyChanged"/> and <see cref="PropertyValueChanged"/> Events for all Properties on-demand (e.g. to bind a Control to the Property's Value without Setting it).
  '''  Raising the Event is not the same as setting the Property Value.
  ''' </summary>
  ''' <remarks>This could be used to build a WinForm PropertyGrid Control, either directly from an instance of a Type derived from <see cref="PropertyChangedNotifyingBase"/>, or from a separate but bound instance used for that very purpose.</remarks>
  Public Sub RaisePropertyChangedForAllProprties()
    For Each kvp In propertyDetailStore
      Dim propName = kvp.Key
      ' Reading through GetValue may raise PropertyValueGet for properties that were never set.
      Dim value As Object = Me.GetValue(Of Object)(propName)
      ' Passing True raises both events even though the old and new values are the same object.
      Me.OnPropertyValueChanged(propName, oldValue:=value, newValue:=value, True)
    Next
  End Sub

  ''' <summary>
  ''' Occurs after the Value of a Property has been stored by <see cref="SetValue">SetValue</see> and differs from its previous Value.
  ''' </summary>
  Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#End Region

#Region "ToString(), Equals(), GetHashcode() Methods"


  ''' <summary>
  ''' Provides a <see cref="String"/> containing the Property Name and Current Value of all Properties whose Value differs from their <see cref="DefaultValueAttribute">Default Value</see>.
  ''' <para>The Property Name and Value are provided as a <see cref="String"/> Format of <c>"{Property}={Value}"</c> per Property, separated by "; ".</para>
  ''' </summary>
  Public Overrides Function [ToString]() As String
    Dim includePropertiesWithDefaultValues As Boolean = False
    ' Defaults are left out unless a property's ToStringSettings asks for them.
    Return Me.ToString(includePropertiesWithDefaultValues)
  End Function

  Public Overloads Function [ToString](ByVal includePropertiesWithDefaultValues As Boolean) As String
    Dim sbPropertyNameValuePairs As New StringBuilder

    For Each kvp In propertyDetailStore
      Dim propName = kvp.Key
      Dim propDetails = kvp.Value
      Dim toStringSettings = propDetails.ToStringSettings
      If toStringSettings.Exclude Then Continue For  ' Property is excluded from ToString() output

      Dim propLabel = If(toStringSettings.Label IsNot Nothing, toStringSettings.Label, propName)
      Dim propValue = Me.GetValue(Of Object)(propName)

      ' The value is compared with Object.Equals against the stored default, so an equal value of
      ' another boxed type is listed as changed.
      If toStringSettings.IncludeDefaultValue OrElse includePropertiesWithDefaultValues OrElse Not Object.Equals(propValue, propDetails.DefaultValue) Then
        If sbPropertyNameValuePairs.Length > 0 Then sbPropertyNameValuePairs.Append("; ")

        ' For a Boolean, only the label is written and never its value. Under the default filter
        ' it appears only while it differs from its default.
        If kvp.Value.PropertyInfo.PropertyType Is GetType(Boolean) Then
          sbPropertyNameValuePairs.Append(propLabel)
        Else
          ' Nothing formats as an empty String.
          Dim strValue As String = String.Format("{0}", propValue)
          ' Left throws for a negative MaxValueStringLength, and a length of 0 writes an empty
          ' value.
          If strValue.Length > toStringSettings.MaxValueStringLength Then strValue = Left(strValue, toStringSettings.MaxValueStringLength)

          If Not String.IsNullOrEmpty(propLabel) Then
            sbPropertyNameValuePairs.AppendFormat("{0}={1}", propLabel, strValue)
          Else
            sbPropertyNameValuePairs.AppendFormat("{0}", strValue)
          End If

        End If
      End If
    Next

    Return sbPropertyNameValuePairs.ToString()

  End Function

  ''' <summary>
  ''' Returns <see cref="System.Boolean"/> to indicate whether the current <see cref="GetValue">Values</see> of the Properties of another instance of this class <c><paramref name="other"/></c> are identical to those of this instance.
  ''' </summary>
  Protected Overloads Function Equals(ByVal other As PropertyChangedNotifyingBase) As Boolean

    For Each kvp In propertyDetailStore
      Dim propName = kvp.Key
      ' Values are read through the String overload of GetValue, so each value is compared in its
      ' String form. Only the property names of this instance are visited.
      Dim valThis = Me.GetValue(propName)
      Dim valOther = other.GetValue(propName)

      If valThis Is Nothing AndAlso valOther Is Nothing Then Continue For
      If Not Object.Equals(valThis, valOther) Then Return False
    Next

    Return True
  End Function

  Public Overrides Function Equals(ByVal obj As Object) As Boolean
    If ReferenceEquals(Nothing, obj) Then Return False
    If ReferenceEquals(Me, obj) Then Return True
    Dim other As PropertyChangedNotifyingBase = TryCast(obj, PropertyChangedNotifyingBase)
    ' This calls the Protected overload, so an instance of another derived type is also compared,
    ' using the property names of this instance.
    Return (other IsNot Nothing) AndAlso Equals(other)
  End Function

  ''' <summary>
  ''' This method overrides the <see cref="Object.GetHashCode">Object.GetHashCode</see> so that the HashCode is built from the current Values of all Properties at the time of the call, in line with <see cref="Equals(Object)"/>.
  ''' </summary>
  ''' <returns>A HashCode combined from the HashCodes of the current Property Values.</returns>
  Public Overrides Function GetHashCode() As Integer
    Dim hashCodes As Integer = 0

    For Each kvp In propertyDetailStore
      Dim propName = kvp.Key
      ' This uses the same String overload of GetValue as Equals. Nothing values are skipped, in
      ' line with Equals treating two Nothing values as equal.
      Dim valThis = Me.GetValue(propName)

      ' The product is taken as a Long and reduced Mod Integer.MaxValue so that CInt cannot
      ' overflow. For example, 10 * 397 = 3970, which is then Xor'ed with the value's hash.
      ' Because the result follows the current values, an instance changed while held in a
      ' hash-based collection is no longer found under its old hash.
      If Not valThis Is Nothing Then hashCodes = CInt(hashCodes * 397L Mod Integer.MaxValue) Xor valThis.GetHashCode
    Next
    Return hashCodes
  End Function

  Public Shared Operator =(ByVal left As PropertyChangedNotifyingBase, ByVal right As PropertyChangedNotifyingBase) As Boolean
    ' Object.Equals returns True for two Nothing operands and False when only one is Nothing,
    ' before it calls the Equals override.
    Return Object.Equals(left, right)
  End Operator

  Public Shared Operator <>(ByVal left As PropertyChangedNotifyingBase, ByVal right As PropertyChangedNotifyingBase) As Boolean
    Return Not Object.Equals(left, right)
  End Operator

#End Region

End Class
