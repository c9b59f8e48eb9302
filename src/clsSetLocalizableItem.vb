' Wraps one clsFormOrControl as a bindable list item holding its name, localizable and ignored
' flags, a progress flag and a status text. The constructor copies these from the component and
' from the project's ignored-module list. After that the fields are independent of the component,
' and each public setter raises PropertyChanged with its own property name so bound controls
' refresh.
Option Explicit On
Imports System.ComponentModel

Public Class clsSetLocalizableItem
    Implements System.ComponentModel.INotifyPropertyChanged

    ''' <summary>
    ''' To facilitate data-bindings (in particular for the dropdown controls), 
    ''' enriched the simple Boolean value for IsLocalizable adding a free-text comment
    ''' For instance, it is not localizable because it is referenced code
    ''' </summary>

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Dim mFoc As clsFormOrControl
    Dim mComponentName As String
    Dim mIsLocalizable As Boolean
    Dim mInProgress As Boolean
    Dim mIsIgnored As Boolean
    Dim mStatusText As String

    Friend Sub New(ByVal foc As clsFormOrControl)
        mFoc = foc
        mComponentName = foc.InternalName
        mIsLocalizable = foc.QuickIsLocalizable
        mInProgress = False
        ' An ignored module starts with the status text returned by ml_string, with "Ignored" as
        ' the given default. Setting IsIgnored later does not update StatusText, so callers change
        ' both.
        mIsIgnored = foc.MLProject.ProjectInfo.IsIgnoredModule(mComponentName)
        If mIsIgnored Then
            mStatusText = MLString.ml_string(1160, "Ignored")
        Else
            mStatusText = ""
        End If
    End Sub

    ''' <summary>
    ''' Raises no PropertyChanged and does not refresh the copied fields, which still describe the
    ''' component given to the constructor.
    ''' </summary>
    Friend Property Foc As clsFormOrControl
        Get
            Return mFoc
        End Get
        Set(value As clsFormOrControl)
            mFoc = value
        End Set
    End Property


    Public Property ComponentName As String
        Get
            Return mComponentName
        End Get
        Set(ByVal value As String)
            mComponentName = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("ComponentName"))
        End Set
    End Property

    Public Property IsLocalizable As Boolean
        Get
            Return mIsLocalizable
        End Get
        Set(ByVal value As Boolean)
            mIsLocalizable = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("IsLocalizable"))
        End Set
    End Property

    Public Property IsIgnored As Boolean
        Get
            Return mIsIgnored
        End Get
        Set(ByVal value As Boolean)
            mIsIgnored = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("IsIgnored"))
        End Set
    End Property

    Public Property InProgress As Boolean
        Get
            Return mInProgress
        End Get
        Set(ByVal value As Boolean)
            mInProgress = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("InProgress"))
        End Set
    End Property

    Public Property StatusText As String
        Get
            Return mStatusText
        End Get
        Set(ByVal value As String)
            mStatusText = value
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("StatusText"))
        End Set
    End Property
End Class
