' Contract for a per-project store of named Boolean, Integer and String attributes and of
' component properties, for a Visual Studio project reached through EnvDTE. InitForProject takes
' the Project and DTE, a flag to create a new store and an extra info string, and StoreContents
' takes a destination store of the same type. Properties are keyed by component plus name and
' handed out as read-only IControlProperty values, so every change goes through the Set, Save and
' Rename methods. Module ignore flags, BulkUpdate and IsReadOnly complete the contract.
Imports System.Collections.Generic

Imports EnvDTE

Interface IProjectInfo

    Function InitForProject(ByVal Project As Project, _
                            ByVal VisStudioDTE As DTE, _
                            ByVal CreateNewStore As Boolean, _
                            ByVal AdditionalInfo As String) As Boolean
    Sub StoreContents(ByVal DestinationStore As IProjectInfo)

    ''' <summary>
    ''' Each attribute getter has an optional default of False, 0 or an empty string, and its setter
    ''' writes under the same Name.
    ''' </summary>
    Function GetBooleanAttribute(ByVal Name As String, Optional ByVal DefaultValue As Boolean = False) As Boolean
    Sub SetBooleanAttribute(ByVal Name As String, ByVal NewValue As Boolean)

    Function GetIntegerAttribute(ByVal Name As String, Optional ByVal DefaultValue As Integer = 0) As Integer
    Sub SetIntegerAttribute(ByVal Name As String, ByVal NewValue As Integer)

    Function GetStringAttribute(ByVal Name As String, Optional ByVal DefaultValue As String = "") As String
    Sub SetStringAttribute(ByVal Name As String, ByVal NewValue As String)

    Sub RemoveAttribute(ByVal Name As String)

    ''' <summary>
    ''' Both key a property by component and property name; AddProperty takes all six fields of
    ''' IControlProperty.
    ''' </summary>
    Function FindProperty(ByVal Component As String, _
                          ByVal Name As String) As IControlProperty
    Function AddProperty(ByVal Component As String, _
                         ByVal Name As String, _
                         ByVal StringID As Integer, _
                         ByVal Selected As Boolean, _
                         ByVal ResourceName As String, _
                         ByVal Hidden As Boolean) As IControlProperty
    ''' <summary>
    ''' RemoveProperties takes a control name, RemoveSingleProperty a property name, and
    ''' RemoveComponent the component alone.
    ''' </summary>
    Sub RemoveProperties(ByVal Component As String, ByVal ControlName As String)
    Sub RemoveSingleProperty(ByVal Component As String, ByVal PropertyName As String)
    Sub RemoveComponent(ByVal Component As String)

    ''' <summary>
    ''' Both return ICollection objects, so a caller can read Count without enumerating.
    ''' </summary>
    Function PropertiesForComponent(ByVal Component As String) As ICollection(Of IControlProperty)
    Function Components() As ICollection(Of String)

    Property BulkUpdate() As Boolean
    ''' <summary>
    ''' Modules are flagged by name; IgnoreModule takes the new Boolean, so the same call both sets
    ''' and clears the flag.
    ''' </summary>
    Function IsIgnoredModule(ByVal ModuleName As String) As Boolean
    Sub IgnoreModule(ByVal ModuleName As String, ByVal Ignore As Boolean)
    Function IgnoredModules() As ICollection(Of String)

    ReadOnly Property IsReadOnly() As Boolean

    ''' <summary>
    ''' SaveProperty takes one property, while SaveProperties takes no argument.
    ''' </summary>
    Sub SaveProperty(ByVal PropRow As IControlProperty)

    Sub SaveProperties()
    ''' <summary>
    ''' IControlProperty exposes no setters, so these methods are how its StringID, Selected,
    ''' ResourceName, Hidden and Name values change.
    ''' </summary>
    Sub SetStringID(ByVal PropRow As IControlProperty, ByVal StringID As Integer)
    Sub SetSelected(ByVal PropRow As IControlProperty, ByVal Selected As Boolean)
    Sub SetResourceName(ByVal PropRow As IControlProperty, ByVal ResourceName As String)
    Sub SetHidden(ByVal PropRow As IControlProperty, ByVal Hidden As Boolean)

    Sub SetName(ByVal PropRow As IControlProperty, ByVal Name As String)

    ''' <summary>
    ''' RenameComponent takes only the old and new names, while RenameControl also needs the
    ''' component that holds the control.
    ''' </summary>
    Sub RenameComponent(ByVal OldName As String, ByVal NewName As String)
    Sub RenameControl(ByVal Component As String, ByVal OldName As String, ByVal NewName As String)
End Interface
