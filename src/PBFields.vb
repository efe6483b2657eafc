' Pairs a database field name with a TM field name and column name plus a visibility flag, and
' keeps such pairs in a keyed list. colPBFields wraps a VB Collection that its constructor
' creates, so every other member works only after New. Add builds a clsPBField from its arguments
' and stores it, optionally under a string key. Item, Remove, Count and For Each all read through
' that same collection.
Option Strict Off
Option Explicit On

Public Class clsPBField
    Private mvarDBFieldName As String
    Private mvarTMFieldName As String
    Private mvarTMColumnName As String
    Private mvarVisible As Boolean

Public Property Visible() As Boolean
        Get
            Visible = mvarVisible
        End Get
        Set(ByVal value As Boolean)
            mvarVisible = value
        End Set
    End Property

Public Property TMColumnName() As String

        Get
            TMColumnName = mvarTMColumnName
        End Get
        Set(ByVal value As String)
            mvarTMColumnName = value
        End Set
    End Property

Public Property TMFieldName() As String

    Get
            TMFieldName = mvarTMFieldName
        End Get
        Set(ByVal value As String)
            mvarTMFieldName = value
        End Set
End Property

Public Property DBFieldName() As String

    Get
        DBFieldName = mvarDBFieldName
    End Get
    Set(ByVal value As String)
        mvarDBFieldName = value
    End Set
End Property

End Class
Public Class colPBFields
    Implements System.Collections.IEnumerable

    ''' <summary>
    ''' One-based Microsoft.VisualBasic.Collection holding the clsPBField objects.
    ''' </summary>
    Private mCol As Collection

Public Function Add(ByRef TMFieldName As String, ByRef DBFieldName As String, ByRef TMColumnName As String, _
            ByRef Visible As Boolean, Optional ByRef sKey As String = "") As clsPBField

    'create a new object
    Dim objNewMember As clsPBField

    Try

        objNewMember = New clsPBField
        objNewMember.TMFieldName = TMFieldName
        objNewMember.DBFieldName = DBFieldName
        objNewMember.TMColumnName = TMColumnName
        objNewMember.Visible = Visible

        ' With an empty key the item is stored unkeyed and is reachable only by position. A
        ' duplicate nonempty key makes Collection.Add throw, which the Catch below handles.
        If Len(sKey) = 0 Then
            mCol.Add(objNewMember)
        Else
            mCol.Add(objNewMember, sKey)
        End If

        'return the object created
        Add = objNewMember
        objNewMember = Nothing

    Catch ex As Exception

        ' After the error is reported, Add returns Nothing, so callers must check the result.
        ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, ex.ToString, ex.Message, "", True, False)
        Add = Nothing

    End Try


End Function
''' <summary>
''' vntIndexKey may be a one-based Integer position or a String key, so Item(1) returns the first
''' field added.
''' </summary>
Default ReadOnly Property Item(ByVal vntIndexKey As Object) As clsPBField
    Get

        Item = mCol.Item(vntIndexKey)
    End Get
End Property
Public ReadOnly Property Count() As Integer
    Get

        Count = mCol.Count()
    End Get
End Property

Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
    GetEnumerator = mCol.GetEnumerator()
End Function

''' <summary>
''' Removing an item shifts each later item's position down by one.
''' </summary>
Public Sub Remove(ByRef vntIndexKey As Object)

    mCol.Remove(vntIndexKey)

End Sub
    Public Sub New()

        mCol = New Collection

    End Sub

End Class
