' Holds part of the file-merge form, a per-item-type record of prefix, suffix and two flags, and
' helpers that find the planar extent of a set of Vector3D points. Each helper walks the sequence
' once with an explicit enumerator and tracks the running extremes of x and y only. The z
' coordinate is ignored, and every result comes back with z set to 0. The helpers share no state,
' so they can be called in any order, but each one enumerates the input afresh.
Imports Framework.GenericClasses.Geometry

Namespace TRANSYT_GUI.Forms
Partial Public Class frmFileMerge
    Inherits FrameworkGui.Forms.frmTemplateMDIChild

End Class
End Namespace

Namespace TRANSYT_GUI.Forms
''' <summary>
''' Plain mutable holder: each property only reads and writes its backing field with no validation,
''' so Prefix and Suffix stay Nothing until set.
''' </summary>
Friend Class ItemTypeAffixOptions
    Public Property Prefix As String
        Get
            Return _prefix
        End Get
        Set(value As String)
            _prefix = value
        End Set
    End Property
    Public Property Suffix As String
        Get
            Return _suffix
        End Get
        Set(value As String)
            _suffix = value
        End Set
    End Property
    Public Property ItemTypeEnabled As Boolean
        Get
            Return _itemTypeEnabled
        End Get
        Set(value As Boolean)
            _itemTypeEnabled = value
        End Set
    End Property
    Public Property ItemTypeSelected As Boolean
        Get
            Return _itemTypeSelected
        End Get
        Set(value As Boolean)
            _itemTypeSelected = value
        End Set
    End Property
    Private _prefix As String
    Private _suffix As String
    Private _itemTypeEnabled As Boolean
    Private _itemTypeSelected As Boolean
End Class
End Namespace

Namespace TRANSYT_GUI.Forms
Friend Module Vector3DBounds
    Public Function BoundsCenter(ByVal points As IEnumerable(Of Vector3D)) As Vector3D
        ' Maxima start at Double.MinValue and minima at Double.MaxValue so the first point
        ' replaces both. A NaN coordinate fails every comparison and is skipped.
        Dim maxX As Double = Double.MinValue
        Dim minX As Double = Double.MaxValue
        Dim maxY As Double = Double.MinValue
        Dim minY As Double = Double.MaxValue
        Using enumerator As IEnumerator(Of Vector3D) = points.GetEnumerator()
            While enumerator.MoveNext()
                Dim current As Vector3D = enumerator.Current
                If current.x > maxX Then
                    maxX = current.x
                End If
                If current.x < minX Then
                    minX = current.x
                End If
                If current.y > maxY Then
                    maxY = current.y
                End If
                If current.y < minY Then
                    minY = current.y
                End If
            End While
        End Using
        ' Midpoint of the extremes: points (1,4) and (5,2) give minX 1 and maxX 5, so the centre x
        ' is 1 + 4/2 = 3, and the centre y is 2 + 2/2 = 3. With no points the span overflows and
        ' both coordinates become negative infinity.
        Dim centerX As Double = minX + (maxX - minX) / 2.0
        Dim centerY As Double = minY + (maxY - minY) / 2.0
        Return New Vector3D(centerX, centerY, 0.0)
    End Function
    Public Function MinCorner(ByVal points As IEnumerable(Of Vector3D)) As Vector3D
        Dim minX As Double = Double.MaxValue
        Dim minY As Double = Double.MaxValue
        Using enumerator As IEnumerator(Of Vector3D) = points.GetEnumerator()
            While enumerator.MoveNext()
                Dim current As Vector3D = enumerator.Current
                If current.x < minX Then
                    minX = current.x
                End If
                If current.y < minY Then
                    minY = current.y
                End If
            End While
        End Using
        ' An empty sequence returns (Double.MaxValue, Double.MaxValue, 0).
        Return New Vector3D(minX, minY, 0.0)
    End Function
    Public Function MaxCorner(ByVal points As IEnumerable(Of Vector3D)) As Vector3D
        Dim maxX As Double = Double.MinValue
        Dim maxY As Double = Double.MinValue
        Using enumerator As IEnumerator(Of Vector3D) = points.GetEnumerator()
            While enumerator.MoveNext()
                Dim current As Vector3D = enumerator.Current
                If current.x > maxX Then
                    maxX = current.x
                End If
                If current.y > maxY Then
                    maxY = current.y
                End If
            End While
        End Using
        ' An empty sequence returns (Double.MinValue, Double.MinValue, 0).
        Return New Vector3D(maxX, maxY, 0.0)
    End Function
End Module
End Namespace
