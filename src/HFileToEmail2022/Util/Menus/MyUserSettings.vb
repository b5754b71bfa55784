' Persists a window's position, size, topmost flag, background colour, state and font size as
' per-user settings through ApplicationSettingsBase. Each property reads and writes the base
' indexer under a key equal to its own name, and the defaults in the attributes apply until a
' value has been stored. Changed values are persisted by calling the inherited Save.
Imports System.Configuration
Imports System.Windows

Namespace Util.Menus
''' <summary>
''' Marked Obsolete, so callers are flagged when they reference this class.
''' </summary>
<Obsolete>
Public Class MyUserSettings
    Inherits System.Configuration.ApplicationSettingsBase

    ''' <summary>
    ''' The key string passed to the indexer must match the property name, because the settings
    ''' provider keys each value by the property that declares it; renaming one without the other
    ''' breaks the lookup.
    ''' </summary>
    <System.Configuration.UserScopedSetting(),
     System.Configuration.DefaultSettingValueAttribute("0"),
     System.Configuration.SettingsDescription("Valor de la propiedad [Left] del formulario ")>
    Public Property WindowLeft() As Double
        Get
            Return Convert.ToDouble(Me("WindowLeft"))
        End Get
        Set (ByVal value As Double)
            Me("WindowLeft") = value
        End Set
    End Property

    <System.Configuration.UserScopedSetting(),
     System.Configuration.DefaultSettingValueAttribute("0"),
     System.Configuration.SettingsDescription("Valor de la propiedad [Top] del formulario ")>
    Public Property WindowTop() As Double
        Get
            Return Convert.ToDouble(Me("WindowTop"))
        End Get
        Set (ByVal value As Double)
            Me("WindowTop") = value
        End Set
    End Property

    <System.Configuration.UserScopedSetting(),
     System.Configuration.DefaultSettingValueAttribute("0"),
     System.Configuration.SettingsDescription("Valor de la propiedad [Width] del formulario ")>
    Public Property WindowWidth() As Double
        Get
            Return Convert.ToDouble(Me("WindowWidth"))
        End Get
        Set(ByVal value As Double)
            Me("WindowWidth") = value
        End Set
    End Property

    <System.Configuration.UserScopedSetting(),
     System.Configuration.DefaultSettingValueAttribute("0"),
     System.Configuration.SettingsDescription("Valor de la propiedad [Height] del formulario ")>
    Public Property WindowHeight() As Double
        Get
            Return Convert.ToDouble(Me("WindowHeight"))
        End Get
        Set(ByVal value As Double)
            Me("WindowHeight") = value
        End Set
    End Property


    ''' <summary>
    ''' Convert.ToBoolean accepts the stored Boolean or the strings True and False; any other string
    ''' throws FormatException.
    ''' </summary>
    <System.Configuration.UserScopedSetting(),
     System.Configuration.DefaultSettingValueAttribute("False"),
     System.Configuration.SettingsDescription("Valor de la propiedad [TopMost] del formulario ")>
    Public Property WindowTopMost() As Boolean
        Get
            Return Convert.ToBoolean(Me("WindowTopMost"))
        End Get
        Set(ByVal value As Boolean)
            Me("WindowTopMost") = value
        End Set
    End Property

    ''' <summary>
    ''' The stored value is cast back with CType, so it must already be a Media.Color; a different
    ''' type in the store throws InvalidCastException.
    ''' </summary>
    <System.Configuration.UserScopedSetting(),
     System.Configuration.DefaultSettingValueAttribute("White"),
     System.Configuration.SettingsDescription("Valor de la propiedad [Background] del formulario ")>
    Public Property WindowBackgroundColor() As System.Windows.Media.Color
        Get
            Return CType(Me("WindowBackgroundColor"), System.Windows.Media.Color)
        End Get
        Set (ByVal value As System.Windows.Media.Color)
            Me("WindowBackgroundColor") = value
        End Set
    End Property

    ''' <summary>
    ''' The default "Normal" must be a WindowState member name for the default to be read.
    ''' </summary>
    <System.Configuration.UserScopedSetting(),
     System.Configuration.DefaultSettingValueAttribute("Normal"),
     System.Configuration.SettingsDescription("Valor de la propiedad [WindowState] del formulario ")>
    Public Property WindowState() As System.Windows.WindowState
        Get
            Return CType(Me("WindowState"), System.Windows.WindowState)
        End Get
        Set(ByVal value As System.Windows.WindowState)
            Me("WindowState") = value
        End Set
    End Property

    <System.Configuration.UserScopedSetting(),
    System.Configuration.DefaultSettingValueAttribute("10"),
    System.Configuration.SettingsDescription("Valor de la propiedad [FontSize] del formulario ")>
    Public Property WindowFontSize() As Double
        Get
            Return CDbl(Me("WindowFontSize"))
        End Get
        Set(ByVal value As Double)
            Me("WindowFontSize") = value
        End Set
    End Property

End Class
End Namespace
