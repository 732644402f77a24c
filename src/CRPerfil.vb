' Holds a user's ID, name, numeric level, level name, privilege text and admin flag, each in a
' private field behind a read-write property that stores values unchanged.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

''' <summary>
''' Plain value holder with no checks. COM clients create it by the ProgId "TelviVik.CRPerfil", so
''' changing that string breaks them.
''' </summary>
<System.Runtime.InteropServices.ProgId("TelviVik.CRPerfil"), VBLibrary.VB6ObjectAttribute("TelviVik.CRPerfil")> Public Class CRPerfil

    ''' <summary>
    ''' String fields start as empty strings, so getters return "" before any set; setting Nothing
    ''' stores Nothing.
    ''' </summary>
    Private mUsrID As String = ""
    Private mUsrNome As String = ""
    ''' <summary>
    ''' Defaults to 0 until set and holds only -32768 to 32767.
    ''' </summary>
    Private mUsrNivel As Short
    Private mUsrNomeNivel As String = ""
    Private mUsrPrivNivel As String = ""
    ''' <summary>
    ''' Defaults to False, so a new instance reports no admin rights.
    ''' </summary>
    Private mSysAdmin As Boolean

    Public Property CR_UserID() As String
        Get
            Return mUsrID
        End Get
        Set(ByVal value As String)
            mUsrID = value
        End Set
    End Property

    Public Property CR_UserNome() As String
        Get
            Return mUsrNome
        End Get
        Set(ByVal value As String)
            mUsrNome = value
        End Set
    End Property

    Public Property CR_UserNivel() As Short
        Get
            Return mUsrNivel
        End Get
        Set(ByVal value As Short)
            mUsrNivel = value
        End Set
    End Property

    Public Property CR_UserNomeNivel() As String
        Get
            Return mUsrNomeNivel
        End Get
        Set(ByVal value As String)
            mUsrNomeNivel = value
        End Set
    End Property

    ''' <summary>
    ''' Privilege text is kept apart from the Short level, and nothing here keeps the two
    ''' consistent.
    ''' </summary>
    Public Property CR_UserPrivilegioNivel() As String
        Get
            Return mUsrPrivNivel
        End Get
        Set(ByVal value As String)
            mUsrPrivNivel = value
        End Set
    End Property

    Public Property CR_SysAdmin() As Boolean
        Get
            Return mSysAdmin
        End Get
        Set(ByVal value As Boolean)
            mSysAdmin = value
        End Set
    End Property

End Class
