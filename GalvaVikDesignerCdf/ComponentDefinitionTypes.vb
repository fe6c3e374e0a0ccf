' Holds in-memory data for building queries: plain name/value and producer/consumer pairs, a query
' definition that keeps table aliases and numbered where clauses in SortedLists keyed by string,
' and a keyed holder for queries. A where clause that carries a TableAlias entry is accepted only
' if that alias is already registered, so AddTableAlias has to run before AddWhereClause for such
' a clause. Removing a clause renumbers the rest from 1 and swaps in a new clause list. The file
' also carries the project's resource and settings accessors, and a record of a substitution
' variable whose server display name falls back through its connection to the server name.
Option Strict Off
Option Explicit On

Imports GalvaVik.Designer.Cdf
Imports System.Collections

''' <summary>
''' Serves only as a container for the nested types below and has no members of its own.
''' </summary>
Public Class ComponentDefinitionTypes
    ' *************************************** 
    ' Cdf Global Declarations
    ' ***************************************
    Public Class NameValuePair
        ''' <summary>
        ''' A plain record with public fields; the constructor sets both and checks neither for
        ''' Nothing.
        ''' </summary>
        Public Name As String
        Public Value As String
        Public Sub New(ByVal n As String, ByVal v As String)
            Name = n
            Value = v
        End Sub
    End Class
    ''' <summary>
    ''' Like NameValuePair, a two-string record with no validation.
    ''' </summary>
    Public Class ProducerConsumerPair
        Public Producer As String
        Public Consumer As String
        Public Sub New(ByVal p As String, ByVal c As String)
            Producer = p
            Consumer = c
        End Sub
    End Class
    ''' <summary>
    ''' Aliases are keyed by alias name, and clauses by the decimal text of their position; each
    ''' clause is an IDictionary whose "Position" entry is set to match its key by AddWhereClause
    ''' (when absent), UpdateWhereClause and RemoveWhereClause.
    ''' </summary>
    Public Class QueryDefinition
        Public Description As String
        ''' <summary>
        ''' A public field that RemoveWhereClause replaces with a new list, so a reference taken
        ''' from it earlier can go stale.
        ''' </summary>
        Public whereClauses As SortedList
        Public tableAliases As SortedList

        Public Sub New()
            whereClauses = New SortedList
            tableAliases = New SortedList
        End Sub

        Public Function TableAliasExists(ByVal aliasName As String) As Boolean
            If tableAliases.ContainsKey(aliasName) Then Return True
            Return False
        End Function
        ''' <summary>
        ''' A duplicate alias is ignored rather than rejected, so the first table name given for an
        ''' alias is kept; remove the alias first to point it at another table.
        ''' </summary>
        Public Sub AddTableAlias(ByVal aliasName As String, ByVal tableName As String)
            If Not tableAliases.ContainsKey(aliasName) Then
                tableAliases.Item(aliasName) = tableName
            End If
        End Sub
        ''' <summary>
        ''' Throws ArgumentException for an unknown alias; where clauses that already name the alias
        ''' are left as they are.
        ''' </summary>
        Public Sub RemoveTableAlias(ByVal aliasName As String)
            If Not tableAliases.ContainsKey(aliasName) Then Throw New ArgumentException("Table alias " & aliasName & " does not exist in list")
            tableAliases.Remove(aliasName)
        End Sub

        ''' <summary>
        ''' The caller's dictionary is stored itself, not a copy, and gets a Position entry only
        ''' when it has none; the list key is always the position argument, e.g. position 3 gives
        ''' key "3".
        ''' </summary>
        Public Sub AddWhereClause(ByVal position As Integer, ByVal clauseAttributes As IDictionary)
            Dim pos As String = position.ToString()
            If Not clauseAttributes.Contains("Position") Then
                clauseAttributes.Add("Position", pos)
            End If

            ' Checked after Position has been added, so a rejected clause still leaves the
            ' caller's dictionary holding a Position entry.
            If clauseAttributes.Contains("TableAlias") Then
                Dim qualifier As String = clauseAttributes.Item("TableAlias").ToString()
                If Not tableAliases.ContainsKey(qualifier) Then Throw New ArgumentException("Table alias " & qualifier & " does not exist in list")
            End If

            ' SortedList.Add throws ArgumentException if a clause already holds this position;
            ' UpdateWhereClause is the way to replace one.
            whereClauses.Add(pos, clauseAttributes)
        End Sub
        ''' <summary>
        ''' Replaces the whole stored dictionary at an existing position and always overwrites its
        ''' Position value to match the key; the TableAlias entry is not checked here as it is in
        ''' AddWhereClause.
        ''' </summary>
        Public Sub UpdateWhereClause(ByVal position As Integer, ByVal clauseAttributes As IDictionary)
            Dim pos As String = position.ToString()
            If Not whereClauses.Contains(pos) Then
                Throw New ArgumentException("Cannot update clause since position " & pos & " is not existing")
            Else
                clauseAttributes.Item("Position") = pos
                whereClauses.Item(pos) = clauseAttributes
            End If

        End Sub
        ''' <summary>
        ''' Throws for an unknown position; otherwise each remaining clause gets a new key and has
        ''' its Position entry rewritten on the same dictionary object, so dictionaries held by
        ''' callers see the new numbers.
        ''' </summary>
        Public Sub RemoveWhereClause(ByVal position As Integer)
            Dim nextKey As Integer
            Dim pos As String = position.ToString()
            If Not whereClauses.Contains(pos) Then Throw New ArgumentException("Clause at position " & pos & " is missing")
            whereClauses.Remove(pos)

            'Since removals can occur out of order, we must reindex and rekey 
            nextKey = 1
            'since SortedList object specified a comparer upon creation the Add method 
            'sorts based on that comparer (default sort is by key using default compare routine)
            Dim tempEntry As DictionaryEntry
            ' A new list is built instead of rekeying in place, so the list being enumerated
            ' is never changed. Example: removing 2 from keys 1, 2, 3 leaves 1, 2, and the
            ' former clause 3 is now keyed and labelled 2. Numbering restarts at 1 even if the
            ' original keys started elsewhere. The clauses are taken in the numeric order of their
            ' keys, since the list sorts its string keys as text ("10" before "2").
            Dim newSortedWhereClauses As SortedList = New SortedList
            Dim wc As IDictionary
            ' Val parses each key as a number, and equal numbers fall back to ordinal text
            ' comparison so two distinct keys never compare as equal, which would make the copy
            ' throw. Example: keys "2", "10", "3" are visited as 2, 3, 10 and become "1", "2",
            ' "3".
            Dim it As IDictionaryEnumerator = New SortedList(whereClauses, Comparer(Of String).Create(Function(a, b) If(Val(a) = Val(b), String.CompareOrdinal(a, b), Val(a).CompareTo(Val(b))))).GetEnumerator
            While it.MoveNext()
                tempEntry = it.Current
                wc = tempEntry.Value
                wc.Item("Position") = nextKey.ToString() 'Position
                newSortedWhereClauses.Add(nextKey.ToString(), wc)
                nextKey = nextKey + 1
            End While
            ' The field now refers to a fresh list, so a whereClauses reference obtained before
            ' this call no longer reflects later changes.
            whereClauses = newSortedWhereClauses

        End Sub
        ''' <summary>
        ''' Returns the stored dictionary itself, so edits to it change the clause directly; an
        ''' unknown position throws ArgumentException.
        ''' </summary>
        Public Function GetWhereClause(ByVal position As Integer) As IDictionary
            Dim pos As String = position.ToString()
            If Not whereClauses.Contains(pos) Then Throw New ArgumentException("Clause at position " & pos & " is missing")
            Return whereClauses.Item(pos)
        End Function

        ''' <summary>
        ''' Returns the live alias list, not a copy, so changes made through it skip AddTableAlias's
        ''' duplicate handling.
        ''' </summary>
        Public Function GetAllTableAliases() As IDictionary
            Return tableAliases
        End Function


    End Class
    ''' <summary>
    ''' Only a keyed container; nothing here limits what the list holds.
    ''' </summary>
    Public Class Querys
        Public query As SortedList
        Public Sub New()
            query = New SortedList
        End Sub
    End Class

End Class ' ComponentDefinitionTypes

Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        ''' <summary>
        ''' Filled on the first read of ResourceManager and reused on every later read.
        ''' </summary>
        Private resourceMan As Global.System.Resources.ResourceManager

        ''' <summary>
        ''' Stays Nothing until the Culture setter assigns it.
        ''' </summary>
        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    ' Looks up resources under the base name "Resources" in the assembly that
                    ' contains this module.
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property
    End Module
End Namespace

Namespace My

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "8.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        ''' <summary>
        ''' Synchronized wraps the single settings instance so access to it is locked, and every
        ''' reader of Default gets this same wrapper.
        ''' </summary>
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property
    End Class
End Namespace

Namespace My
	
	<Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
	 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
	Friend Module MySettingsProperty
		
		<Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")>  _
		Friend ReadOnly Property Settings() As Global.GalvaVik.Designer.Cdf.My.MySettings
			Get
				' My.Settings resolves to the shared MySettings.Default instance.
				Return Global.GalvaVik.Designer.Cdf.My.MySettings.Default
			End Get
		End Property
	End Module
End Namespace

Namespace Global.GalvaVik.Designer
    ''' <summary>
    ''' The four-argument constructor also records the connection name and table name, while the
    ''' two-argument one leaves them Nothing; neither sets ServerName, DatabaseName or Connection,
    ''' which stay Nothing until assigned.
    ''' </summary>
    Public Class SubstitutionVariableInformation
        Public Sub New(ByVal substType As String, ByVal substValue As String)
            Me.SubstitutionValue = substValue
            Me.SubstitutionType = substType
            Me.DatabaseConnectionName = Nothing
            Me.TableName = Nothing
        End Sub

        Public Sub New(ByVal substType As String, ByVal substValue As String, ByVal dbConnName As String, ByVal tabName As String)
            Me.SubstitutionValue = substValue
            Me.SubstitutionType = substType
            Me.DatabaseConnectionName = dbConnName
            Me.TableName = tabName
        End Sub

        Public Property SubstitutionType() As String
            Get
                Return m_substType
            End Get
            Set(ByVal Value As String)
                m_substType = Value
            End Set
        End Property

        Public Property ServerName() As String
            Get
                Return m_serverName
            End Get
            Set(ByVal Value As String)
                m_serverName = Value
            End Set
        End Property

        ''' <summary>
        ''' Falls back in order: an explicitly set display name, then the Connection's
        ''' DatabaseServerDisplayName, then ServerName. Example: with no display name and Connection
        ''' Nothing, it returns ServerName, possibly Nothing. Setting it back to Nothing restores
        ''' the fallback, while an empty string counts as set and is returned.
        ''' </summary>
        Public Property ServerDisplayName() As String
            Get
                If Not IsNothing(m_serverDisplayName) Then
                    Return m_serverDisplayName
                End If
                If Not IsNothing(Me.Connection) Then
                    Return Me.Connection.DatabaseServerDisplayName
                End If
                Return Me.ServerName
            End Get
            Set(ByVal Value As String)
                m_serverDisplayName = Value
            End Set
        End Property

        Public Property DatabaseName() As String
            Get
                Return m_databaseName
            End Get
            Set(ByVal Value As String)
                m_databaseName = Value
            End Set
        End Property

        Public Property SubstitutionValue() As String
            Get
                Return m_substValue
            End Get
            Set(ByVal Value As String)
                m_substValue = Value
            End Set
        End Property

        Public Property DatabaseConnectionName() As String
            Get
                Return m_databaseConnectionName
            End Get
            Set(ByVal Value As String)
                m_databaseConnectionName = Value
            End Set
        End Property

        Public Property Connection() As BaseClasses.Configuration.DatabaseConnection
            Get
                Return m_connection
            End Get
            Set(ByVal Value As BaseClasses.Configuration.DatabaseConnection)
                m_connection = Value
            End Set
        End Property

        Public Property TableName() As String
            Get
                Return m_tableName
            End Get
            Set(ByVal Value As String)
                m_tableName = Value
            End Set
        End Property

        Private m_substType As String
        Private m_serverName As String
        Private m_serverDisplayName As String
        Private m_databaseName As String
        Private m_substValue As String
        Private m_databaseConnectionName As String
        Private m_connection As BaseClasses.Configuration.DatabaseConnection
        Private m_tableName As String
    End Class
End Namespace
