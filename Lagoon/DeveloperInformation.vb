' Defines a custom attribute that records development metadata about a class or method: procedure
' name, developer, description, change date, tested flag, status and comments. All seven values
' are set once by the constructor and exposed only through read-only properties, so any code that
' reads the attribute back from a type or method sees exactly what was written at the declaration.
Imports System.Security.Cryptography
Imports System.Security
Imports System.Data.SqlClient
Imports System.Web.Mail
Imports System.Web

Imports System.Object

Imports System.Environment
Imports Microsoft.VisualBasic
Imports IvyEN.IvyEncrypt
Imports spidmonitor
Imports System.ComponentModel

''' <summary>
''' Usage is limited to classes and methods, and because AllowMultiple is not set, each target can
''' carry at most one instance.
''' </summary>
<AttributeUsage(AttributeTargets.Class Or AttributeTargets.Method)> _
Public Class DeveloperInformation : Inherits Attribute
    Private m_ProcedureName As String
    Private m_DeveloperName As String
    Private m_ProcedureDescription As String
    ''' <summary>
    ''' The change date is kept as free text and never parsed, so any string format is accepted.
    ''' </summary>
    Private m_ProcedureChangeDate As String

    Private m_ProcedureTested As Boolean
    Private m_ProcedureStatus As String
    Private m_ProcedureComments As String

    ReadOnly Property ProcedureName() As String
        Get
            Return m_ProcedureName
        End Get
    End Property
    ReadOnly Property DeveloperName() As String
        Get
            Return m_DeveloperName
        End Get
    End Property
    ReadOnly Property ProcedureDescription() As String
        Get
            Return m_ProcedureDescription
        End Get
    End Property
    ReadOnly Property ProcedureChangeDate() As String
        Get
            Return m_ProcedureChangeDate
        End Get
    End Property
    ReadOnly Property ProcedureTested() As Boolean
        Get
            Return m_ProcedureTested
        End Get
    End Property
    ReadOnly Property ProcedureStatus() As String
        Get
            Return m_ProcedureStatus
        End Get
    End Property
    ReadOnly Property ProcedureComments() As String
        Get
            Return m_ProcedureComments
        End Get
    End Property
    ''' <summary>
    ''' The first four arguments are required and the last three default to False and empty strings.
    ''' The properties have no setters, so values can only be given as positional arguments, not as
    ''' named arguments in the attribute syntax.
    ''' </summary>
    Public Sub New(ByVal strProcedureName As String, ByVal strDeveloperName As String, ByVal strProcedureDescription As String, ByVal strProcedureChangeDate As String, Optional ByVal boolProcedureTested As Boolean = False, Optional ByVal strProcedureStatus As String = "", Optional ByVal strProcedureComments As String = "")
        m_ProcedureName = strProcedureName
        m_DeveloperName = strDeveloperName
        m_ProcedureDescription = strProcedureDescription
        m_ProcedureChangeDate = strProcedureChangeDate

        m_ProcedureTested = boolProcedureTested
        m_ProcedureStatus = strProcedureStatus
        m_ProcedureComments = strProcedureComments
    End Sub
End Class
