' Holds plain data values for node and point records. Each class stores its values in protected
' fields exposed through read-write properties, with no validation or derived state. The
' parameterless constructor leaves every field at its default: Nothing for strings and zero for
' numbers. The other constructor sets all fields at once. Subclasses can read and write the
' protected fields directly, bypassing the properties.
Option Strict Off
Option Explicit On

Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.EditorExt
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geoprocessor
Imports ESRI.ArcGIS.GeoDatabaseDistributed
Imports ESRI.ArcGIS.GeoDatabaseExtensions
Imports ESRI.ArcGIS.Analyst3D
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.DisplayUI
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.Framework
Imports ETGTCommonApp.ETCommon
Imports ETGTCommonApp.ETConstants

Namespace CytaRen
''' <summary>
''' Pairs a string plID with a nodeType code and an ang value; no range is enforced on either
''' number.
''' </summary>
Public Class ETPlAtNode
    Protected _plID As String
    Protected _nodeType As Short
    Protected _ang As Double

    ''' <summary>
    ''' Used where an instance is created first and then filled through the properties; plID stays
    ''' Nothing until it is set.
    ''' </summary>
    Public Sub New()

    End Sub
    Public Sub New(ByVal plID As String, ByVal nodeType As Short, ByVal ang As Double)
        _plID = plID
        _nodeType = nodeType
        _ang = ang
    End Sub
    Public Property plID() As String
        Get
            Return _plID
        End Get
        Set(ByVal value As String)
            _plID = value
        End Set
    End Property

    Public Property nodeType() As Short
        Get
            Return _nodeType
        End Get
        Set(ByVal value As Short)
            _nodeType = value
        End Set
    End Property
    Public Property ang() As Double
        Get
            Return _ang
        End Get
        Set(ByVal value As Double)
            _ang = value
        End Set
    End Property
End Class

''' <summary>
''' A bare X/Y pair; both coordinates are 0 when the empty constructor is used.
''' </summary>
Public Class ETPoint
    Protected _X As Double
    Protected _Y As Double

    Public Sub New()

    End Sub
    Public Sub New(ByVal x As Double, ByVal y As Double)
        _X = x
        _Y = y
    End Sub

    Public Property X() As Double
        Get
            Return _X
        End Get
        Set(ByVal value As Double)
            _X = value
        End Set
    End Property

    Public Property Y() As Double
        Get
            Return _Y
        End Get
        Set(ByVal value As Double)
            _Y = value
        End Set
    End Property
End Class
''' <summary>
''' Carries the same X and Y as ETPoint plus Pos1 and Pos2, but does not derive from it, so an
''' ETPointPos cannot be passed where an ETPoint is expected.
''' </summary>
Public Class ETPointPos

    Protected _X As Double
    Protected _Y As Double
    Protected _Pos1 As Double
    Protected _Pos2 As Double

    Public Sub New()

    End Sub

    ''' <summary>
    ''' The arguments map one-to-one onto the fields in the order given, with no conversion or
    ''' check.
    ''' </summary>
    Public Sub New(ByVal x As Double, ByVal y As Double, ByVal Pos1 As Double, ByVal Pos2 As Double)
        _X = x
        _Y = y
        _Pos1 = Pos1
        _Pos2 = Pos2

    End Sub

    Public Property X() As Double
        Get
            Return _X
        End Get
        Set(ByVal value As Double)
            _X = value
        End Set
    End Property

    Public Property Y() As Double
        Get
            Return _Y
        End Get
        Set(ByVal value As Double)
            _Y = value
        End Set
    End Property

    Public Property Pos1() As Double
        Get
            Return _Pos1
        End Get
        Set(ByVal value As Double)
            _Pos1 = value
        End Set
    End Property

    Public Property Pos2() As Double
        Get
            Return _Pos2
        End Get
        Set(ByVal value As Double)
            _Pos2 = value
        End Set
    End Property

End Class
End Namespace
