' Keeps objects in a keyed DictionaryBase, together with a date range that starts and ends on the
' day of creation. Add_new, Remove and the default Item property turn failures into return values.
' Add_new and Remove also show the error in a message box.
Option Explicit On
Imports System.Collections
Public Class clsO
    Inherits System.Collections.DictionaryBase

    Private mDateBegin As Date = Date.Today
    Private mDateEnd As Date = Date.Today

    Public Property DateBegin() As Date
        Get
            DateBegin = mDateBegin
        End Get
        Set(ByVal Value As Date)
            mDateBegin = Value
        End Set
    End Property

    Public Property DateEnd() As Date
        Get
            DateEnd = mDateEnd
        End Get
        Set(ByVal Value As Date)
            mDateEnd = Value
        End Set
    End Property

    Public Overridable Function Add_new(ByVal key As String, _
                                        ByVal ob As Object, _
                                        Optional ByVal isView As Boolean = True) As Boolean
        Add_new = False
        Try


            ' A duplicate key is not an error: the stored object stays and False comes back
            ' without a message.
            If Not Dictionary.Contains(key) Then
                Dictionary.Add(key, ob)
                Add_new = True
            End If

        Catch ex As Exception
            If isView Then
                MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().ToString & " - " & ex.Message, L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

        End Try

    End Function

    Public Function Remove(ByVal key As Object) As Boolean
        Try
            ' An absent key is ignored and still yields True. Only a failure such as a Nothing key
            ' yields False.
            Dictionary.Remove(key)
            Return True
        Catch ex As Exception
            MessageBox.Show(System.Reflection.MethodBase.GetCurrentMethod().ToString & " - " & ex.Message, L_ERR, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    Default Public ReadOnly Property Item(ByVal key As Object) As Object
        Get
            ' A missing key and a lookup that throws both give Nothing, the same as a stored
            ' Nothing value.
            Try
                If Dictionary.Contains(key) Then
                    Item = Dictionary.Item(key)

                Else
                    Item = Nothing
                End If
                Exit Property
            Catch ex As Exception
                Item = Nothing
            End Try
        End Get
    End Property
End Class
