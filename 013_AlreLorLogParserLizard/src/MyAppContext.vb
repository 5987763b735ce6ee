' Supplies the application's identity to code that works through the IAppContext interface. The
' name, code name and version numbers come from compile-time constants. Debug mode and the user
' files folder are read from and written to MyAppSettings rather than held in this object. The
' extension object starts as a new MyAppContextEx and must stay that concrete type. One shared
' Random is created per process for all callers.
Option Explicit On

Imports System.Xml.Serialization
Imports AlreLor.RunningApplication
Imports AlreLor.Services.RunningApplication
Imports AlreLor.WinForms.RunningApplication

Public Class MyAppContext
    Implements IAppContext


#Region "Constants"

    Friend Const ApplicationVersionMajorConst As String = "8"
    Friend Const ApplicationVersionMinorConst As String = "8"
    Friend Const ApplicationVersionPatchConst As String = "0"

    Friend Const ApplicationNameConst As String = "Log Parser Lizard"
    Friend Const ApplicationCodeNameConst As String = "LPL"
    Friend Const WebLinkConst As String = "www.product-site.example"
    Friend Const ShortDescriptionConst As String = "Powerful log parser and data analyzer from www.vendor-site.example"

    Friend Const CopyrightMessage As String = "Copyright (C) 2006 - 2026"

#End Region

    ''' <summary>
    ''' Built at compile time from the three string constants, so major 8, minor 8 and patch 0 give
    ''' "8.8.0", the same text ApplicationVersion returns.
    ''' </summary>
    Public Const ApplicationVersionConst As String = ApplicationVersionMajorConst & "." & ApplicationVersionMinorConst & "." & ApplicationVersionPatchConst


#Region "Properties"

    ''' <summary>
    ''' The string constant converts implicitly to Integer on return, so each version part constant
    ''' must hold digits only or this getter fails at run time.
    ''' </summary>
    Public ReadOnly Property ApplicationVersionMajor() As Integer Implements IAppContext.ApplicationVersionMajor
        Get
            Return ApplicationVersionMajorConst
        End Get
    End Property

    Public ReadOnly Property ApplicationVersionMinor() As Integer Implements IAppContext.ApplicationVersionMinor
        Get
            Return ApplicationVersionMinorConst
        End Get
    End Property

    Public ReadOnly Property ApplicationVersionPatch() As Integer Implements IAppContext.ApplicationVersionPatch
        Get
            Return ApplicationVersionPatchConst
        End Get
    End Property

    Public ReadOnly Property ApplicationName() As String Implements IAppContext.ApplicationName
        Get
            Return ApplicationNameConst
        End Get
    End Property

    Public ReadOnly Property ApplicationCodeName() As String Implements IAppContext.ApplicationCodeName
        Get
            Return ApplicationCodeNameConst
        End Get
    End Property

    Public ReadOnly Property ApplicationNameAndVersion() As String Implements IAppContext.ApplicationNameAndVersion
        Get
            ' Joins the application name and the dotted version with a single space, so the
            ' version part reads " 8.8.0" after the name.
            Return ApplicationName & " " & ApplicationVersion
        End Get
    End Property

    Public ReadOnly Property ApplicationVersion() As String Implements IAppContext.ApplicationVersion
        Get
            ' Rebuilt from the integer properties on each call, so a leading zero in a constant
            ' would be dropped: a part written "08" shows as 8.
            Return $"{ApplicationVersionMajor}.{ApplicationVersionMinor}.{ApplicationVersionPatch}"
        End Get
    End Property

    Public ReadOnly Property ApplicationVersionShort() As String Implements IAppContext.ApplicationVersionShort
        Get
            Return $"{ApplicationVersionMajor}.{ApplicationVersionMinor}"
        End Get
    End Property

    ''' <summary>
    ''' Shared by all instances and seeded once from the clock. Taking Ticks Mod Integer.MaxValue
    ''' keeps the Long seed inside Integer range, so CInt cannot overflow.
    ''' </summary>
    Public Shared Random As New Random(CInt(DateTime.Now.Ticks Mod Integer.MaxValue))

#End Region


    Public Property CommandLine As CommandLineArguments Implements IAppContext.CommandLine


#Region "Properties from extensions"

    Private m_Extensions As New MyAppContextEx

    Public Property Extensions As IAppContextEx Implements IAppContext.Extensions
        Get
            Return m_Extensions
        End Get
        Set(value As IAppContextEx)
            ' CType requires the assigned object to be a MyAppContextEx. Any other IAppContextEx
            ' implementation throws InvalidCastException here.
            m_Extensions = CType(value, MyAppContextEx)
        End Set
    End Property

    Public Property DebugMode As Boolean Implements IAppContext.DebugMode
        Get
            ' There is no local field. The flag lives in MyAppSettings, so reading or setting it
            ' here acts on the same state as code that uses MyAppSettings directly.
            Return MyAppSettings.DebugMode
        End Get
        Set(value As Boolean)
            MyAppSettings.DebugMode = value
        End Set
    End Property

    Public Property UserDocsFolder As String Implements IAppContext.UserDocsFolder
        Get
            ' Like DebugMode, this forwards to the stored settings instead of keeping a copy.
            Return MyAppSettings.OtherOptions.DefaultUserFilesFolder
        End Get
        Set(value As String)
            MyAppSettings.OtherOptions.DefaultUserFilesFolder = value
        End Set
    End Property

#End Region


End Class
