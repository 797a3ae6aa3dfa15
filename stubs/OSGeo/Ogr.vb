' Stand-in for GDAL's .NET bindings (OSGeo.OGR), which no registry serves here: only the members
' that Jalmerel calls, each handing the work to Debian's libgdal through GDAL's C API.
Namespace OSGeo.OGR

    Public Enum wkbGeometryType
        ''' <summary>
        ''' The bindings' enum has many more geometry types; only the point is given here, with its
        ''' C API value 1.
        ''' </summary>
        wkbPoint = 1
    End Enum

    ' OGR's field types, with the names and numbers of the C API's OGRFieldType.
    Public Enum FieldType
        OFTInteger = 0
        OFTIntegerList = 1
        OFTReal = 2
        OFTRealList = 3
        OFTString = 4
        OFTStringList = 5
        OFTWideString = 6
        OFTWideStringList = 7
        OFTBinary = 8
        OFTDate = 9
        OFTTime = 10
        OFTDateTime = 11
        OFTInteger64 = 12
        OFTInteger64List = 13
    End Enum

    Friend Module Capi
        Friend Const GdalLib = "libgdal.so.32"
        <DllImport(GdalLib)> Friend Sub OGRRegisterAll()
        End Sub
        <DllImport(GdalLib)> Friend Function OGROpen(path As String, update As Integer, drivers As IntPtr) As IntPtr
        End Function
        <DllImport(GdalLib)> Friend Sub OGR_DS_Destroy(ds As IntPtr)
        End Sub
        <DllImport(GdalLib)> Friend Function OGR_DS_GetLayerByName(ds As IntPtr, name As String) As IntPtr
        End Function
        <DllImport(GdalLib)> Friend Function OGR_L_GetLayerDefn(layer As IntPtr) As IntPtr
        End Function
        <DllImport(GdalLib)> Friend Function OGR_L_CreateFeature(layer As IntPtr, feature As IntPtr) As Integer
        End Function
        <DllImport(GdalLib)> Friend Function OGR_FD_GetFieldCount(defn As IntPtr) As Integer
        End Function
        <DllImport(GdalLib)> Friend Function OGR_FD_GetFieldDefn(defn As IntPtr, i As Integer) As IntPtr
        End Function
        <DllImport(GdalLib)> Friend Function OGR_FD_GetFieldIndex(defn As IntPtr, name As String) As Integer
        End Function
        <DllImport(GdalLib)> Friend Function OGR_Fld_GetNameRef(field As IntPtr) As IntPtr
        End Function
        <DllImport(GdalLib)> Friend Function OGR_Fld_GetType(field As IntPtr) As Integer
        End Function
        <DllImport(GdalLib)> Friend Function OGR_F_Create(defn As IntPtr) As IntPtr
        End Function
        <DllImport(GdalLib)> Friend Sub OGR_F_Destroy(feature As IntPtr)
        End Sub
        <DllImport(GdalLib)> Friend Function OGR_F_GetFieldIndex(feature As IntPtr, name As String) As Integer
        End Function
        <DllImport(GdalLib)> Friend Sub OGR_F_SetFieldString(feature As IntPtr, i As Integer, value As String)
        End Sub
        <DllImport(GdalLib)> Friend Sub OGR_F_SetFieldInteger(feature As IntPtr, i As Integer, value As Integer)
        End Sub
        <DllImport(GdalLib)> Friend Sub OGR_F_SetFieldDouble(feature As IntPtr, i As Integer, value As Double)
        End Sub
        <DllImport(GdalLib)> Friend Function OGR_F_SetGeometry(feature As IntPtr, geometry As IntPtr) As Integer
        End Function
        <DllImport(GdalLib)> Friend Function OGR_G_CreateGeometry(type As Integer) As IntPtr
        End Function
        <DllImport(GdalLib)> Friend Sub OGR_G_DestroyGeometry(geometry As IntPtr)
        End Sub
        <DllImport(GdalLib)> Friend Sub OGR_G_AssignSpatialReference(geometry As IntPtr, srs As IntPtr)
        End Sub
        <DllImport(GdalLib)> Friend Sub OGR_G_AddPoint_2D(geometry As IntPtr, x As Double, y As Double)
        End Sub
    End Module

    Public Class Ogr
        Public Shared Sub RegisterAll()
            OGRRegisterAll()
        End Sub

        ''' <summary>Nothing when GDAL can't open the file.</summary>
        Public Shared Function Open(path As String, update As Integer) As DataSource
            Dim handle = OGROpen(path, update, IntPtr.Zero)
            If handle = IntPtr.Zero Then Return Nothing
            Return New DataSource(handle)
        End Function
    End Class

    ''' <summary>Closed, and its changes written, by Dispose, or else when no layer of it is in use any more.</summary>
    Public Class DataSource
        Friend ReadOnly Handle As IntPtr

        Friend Sub New(handle As IntPtr)
            Me.Handle = handle
        End Sub

        Public Function GetLayerByName(name As String) As Layer
            Dim layer = OGR_DS_GetLayerByName(Handle, name)
            If layer = IntPtr.Zero Then Return Nothing
            Return New Layer(layer, Me)
        End Function

        ''' <summary>
        ''' Unlike the bindings, this class does not implement IDisposable, so Using cannot take it,
        ''' and a second call destroys the handle again because it is never cleared.
        ''' </summary>
        Public Sub Dispose()
            OGR_DS_Destroy(Handle)
            GC.SuppressFinalize(Me)
        End Sub

        Protected Overrides Sub Finalize()
            OGR_DS_Destroy(Handle)
        End Sub
    End Class

    Public Class Layer
        Private ReadOnly Handle As IntPtr
        Private ReadOnly Source As DataSource

        Friend Sub New(handle As IntPtr, source As DataSource)
            Me.Handle = handle
            Me.Source = source
        End Sub

        Public Function GetLayerDefn() As FeatureDefn
            Return New FeatureDefn(OGR_L_GetLayerDefn(Handle), Source)
        End Function

        Public Function CreateFeature(feature As Feature) As Integer
            Dim result = OGR_L_CreateFeature(Handle, feature.Handle)
            GC.KeepAlive(Source)
            Return result
        End Function
    End Class

    Public Class FeatureDefn
        Friend ReadOnly Handle As IntPtr
        Private ReadOnly Source As DataSource

        Friend Sub New(handle As IntPtr, source As DataSource)
            Me.Handle = handle
            Me.Source = source
        End Sub

        Public Function GetFieldCount() As Integer
            Return OGR_FD_GetFieldCount(Handle)
        End Function

        Public Function GetFieldDefn(i As Integer) As FieldDefn
            Return New FieldDefn(OGR_FD_GetFieldDefn(Handle, i), Source)
        End Function

        Public Function GetFieldIndex(name As String) As Integer
            Return OGR_FD_GetFieldIndex(Handle, name)
        End Function
    End Class

    Public Class FieldDefn
        Private ReadOnly Handle As IntPtr
        Private ReadOnly Source As DataSource

        Friend Sub New(handle As IntPtr, source As DataSource)
            Me.Handle = handle
            Me.Source = source
        End Sub

        Public Function GetName() As String
            Return Marshal.PtrToStringAnsi(OGR_Fld_GetNameRef(Handle))
        End Function

        Public Function GetFieldType() As FieldType
            Return CType(OGR_Fld_GetType(Handle), FieldType)
        End Function
    End Class

    ''' <summary>
    ''' This stub has no finalizer, so a feature that is never disposed is never destroyed, whereas
    ''' the bindings' Feature also frees it when finalized.
    ''' </summary>
    Public Class Feature
        Implements IDisposable
        Friend Handle As IntPtr

        Public Sub New(defn As FeatureDefn)
            Handle = OGR_F_Create(defn.Handle)
        End Sub

        ' The caller's late binding picks an overload by the value's type; Nothing takes a numeric
        ' one and so writes 0.
        Public Sub SetField(name As String, value As String)
            OGR_F_SetFieldString(Handle, OGR_F_GetFieldIndex(Handle, name), value)
        End Sub

        Public Sub SetField(name As String, value As Integer)
            OGR_F_SetFieldInteger(Handle, OGR_F_GetFieldIndex(Handle, name), value)
        End Sub

        Public Sub SetField(name As String, value As Double)
            OGR_F_SetFieldDouble(Handle, OGR_F_GetFieldIndex(Handle, name), value)
        End Sub

        ''' <summary>The feature keeps its own copy of the geometry.</summary>
        Public Function SetGeometry(geometry As Geometry) As Integer
            Return OGR_F_SetGeometry(Handle, geometry.Handle)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            If Handle <> IntPtr.Zero Then OGR_F_Destroy(Handle)
            Handle = IntPtr.Zero
        End Sub
    End Class

    ''' <summary>
    ''' Unlike the bindings' Geometry, this one has no Dispose, so only its finalizer frees it.
    ''' </summary>
    Public Class Geometry
        Friend ReadOnly Handle As IntPtr

        Public Sub New(type As wkbGeometryType)
            Handle = OGR_G_CreateGeometry(type)
        End Sub

        ''' <summary>The geometry takes its own reference to it.</summary>
        Public Sub AssignSpatialReference(reference As OSR.SpatialReference)
            OGR_G_AssignSpatialReference(Handle, reference.Handle)
        End Sub

        Public Sub AddPoint_2D(x As Double, y As Double)
            OGR_G_AddPoint_2D(Handle, x, y)
        End Sub

        Protected Overrides Sub Finalize()
            OGR_G_DestroyGeometry(Handle)
        End Sub
    End Class

End Namespace
