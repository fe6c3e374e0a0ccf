' Gives shared access to application-wide named values. The store is ASP.NET Application state
' when an HTTP context exists, and a private ManagementNamedValueCollection otherwise. Reading
' Instance picks the store and records the choice in a shared flag. Item, Add, Remove, Lock and
' UnLock all follow that flag, so Instance should be read first, and the choice stands until
' Instance is read again.
Imports System.Web
Imports System.Management

''' <summary>
''' Summary description for ApplicationState.
''' </summary>
Public Class ApplicationState
	Inherits Specialized.NameObjectCollectionBase

	''' <summary>
	''' The private constructor leaves only the shared members for callers to use.
	''' </summary>
	Private Sub New()

	End Sub

#Region "Instance Property"
	Public Shared ReadOnly Property Instance() As Specialized.NameObjectCollectionBase
		Get
			If Not IsNothing(Web.HttpContext.Current) AndAlso Not IsNothing(Web.HttpContext.Current.Application) Then
				_useHttpContext = True
                Return web.HttpContext.Current.Application
			Else
				_useHttpContext = False
                Return _collection
			End If
		End Get
	End Property

#End Region

#Region "Item Methods"
	Public Shared Property Item(ByVal key As String) As Object
		Get
			If _useHttpContext Then
                Return HttpContext.Current.Application.Item(key)
			Else
                Return CType(_collection, ManagementNamedValueCollection).Item(key)
			End If
		End Get
		Set(ByVal Value As Object)
			If _useHttpContext Then
                HttpContext.Current.Application.Item(key) = Value
			Else
                ' Removing an existing entry first lets the setter replace the value under that
                ' key.
                If Not IsNothing(CType(_collection, ManagementNamedValueCollection).Item(key)) Then
                    CType(_collection, ManagementNamedValueCollection).Remove(key)
                End If
                CType(_collection, ManagementNamedValueCollection).Add(key, Value)
			End If
		End Set
    End Property
	Public Shared ReadOnly Property Item(ByVal index As Int32) As Object
		Get
			If _useHttpContext Then
				Return HttpContext.Current.Application.Item(index)
			Else
				' The index is turned into a key through the base Keys list, and the value is then
				' looked up by that name.
				Return CType(_collection, ManagementNamedValueCollection).Item(_collection.Keys(index))
			End If
		End Get
    End Property
#End Region

#Region " Methods "

	Public Shared Sub Add(ByVal name As String, ByVal value As Object)
		If _useHttpContext Then
            HttpContext.Current.Application.Add(name, value)
		Else
            CType(_collection, ManagementNamedValueCollection).Add(name, value)
		End If
	End Sub

	Public Shared Sub Remove(ByVal name As String)
		If _useHttpContext Then
            HttpContext.Current.Application.Remove(name)
		Else
            CType(_collection, ManagementNamedValueCollection).Remove(name)
		End If
	End Sub

	''' <summary>
	''' Only Application state is locked; with the private collection this call does nothing.
	''' </summary>
	Public Shared Sub Lock()
		If _useHttpContext Then
            HttpContext.Current.Application.Lock()
		End If
	End Sub

	Public Shared Sub UnLock()
		If _useHttpContext Then
            HttpContext.Current.Application.UnLock()
		End If
	End Sub

#End Region

#Region "Members"
    ''' <summary>
    ''' This flag is set only by Instance and is False until Instance is first read.
    ''' </summary>
    Private Shared _useHttpContext As Boolean
    ''' <summary>
    ''' The field is declared as the base type, so each use casts it back to
    ''' ManagementNamedValueCollection.
    ''' </summary>
    Private Shared _collection As  Specialized.NameObjectCollectionBase = New ManagementNamedValueCollection()
#End Region

End Class
