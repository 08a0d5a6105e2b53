' Declares P/Invoke entry points into the native FBXImporter.dll, which does all the FBX reading;
' this class holds no state of its own. The loaded scene lives on the native side, and index
' arguments are positions within it. ObjectIndex ranges below GetObjectCount, PolyIndex below
' GetObjectPolyCount for that object, VertexIndex below GetObjectPolyVertexCount, and CameraIndex
' below GetCameraCount. Value results come back through ByRef Double parameters that the native
' code writes.
Imports System.Runtime.InteropServices

Public Class FBXSDK

    '  LoadFile: define either a char (ANSI) or string (UNICODE) pointer to the filename
    '  GetCameraData: Converts a given Cameraindex to an actual cameraobjekt and
    '                 returns Position, LookAt Point, Upvector in a righ handed
    '                 coordinatesystem

    'Load FBXImporter.dll
    'Init the FBX file importer
    <DllImport("FBXImporter.dll", EntryPoint:="InitSDK")> _
    Public Shared Sub InitSDK()
    End Sub


    'Unload FBXImporter.dll
    <DllImport("FBXImporter.dll", EntryPoint:="ShutDownSDK")> _
    Public Shared Sub ShutDownSDK()
    End Sub

    ''' <summary>
    ''' Only this import states Cdecl; the others use the platform default calling convention, which
    ''' is StdCall on 32-bit Windows. Passing one Byte ByRef hands the native code the address of
    ''' that byte. The caller therefore passes the first element of a byte array holding the name,
    ''' and no length travels with it.
    ''' </summary>
    <DllImport("FBXImporter.dll", EntryPoint:="LoadFile", CallingConvention:=CallingConvention.Cdecl)> _
    Public Shared Sub LoadFile(ByRef Filename As Byte)
    End Sub

    'Returns the objectcount of the loaded scene
    <DllImport("FBXImporter.dll", EntryPoint:="GetObjectCount")> _
    Public Shared Function GetObjectCount() As Integer
    End Function


    'Returns the polycount of the object with the given ObjectIndex
    <DllImport("FBXImporter.dll", EntryPoint:="GetObjectPolyCount")> _
    Public Shared Function GetObjectPolyCount(ByVal ObjectIndex As Integer) As Integer
    End Function

    'Returns the vertex count of the polygon with the given PolyIndex
    <DllImport("FBXImporter.dll", EntryPoint:="GetObjectPolyVertexCount")> _
    Public Shared Function GetObjectPolyVertexCount(ByVal ObjectIndex As Integer, ByVal PolyIndex As Integer) As Integer
    End Function

    ''' <summary>
    ''' By default a Boolean return is marshaled as a 4-byte Win32 BOOL; the three ByRef doubles
    ''' receive X, Y and Z in that order.
    ''' </summary>
    <DllImport("FBXImporter.dll", EntryPoint:="GetObjectTranslation")> _
    Public Shared Function GetObjectTranslation(ByVal ObjectIndex As Integer, ByRef iX As Double, ByRef iY As Double, ByRef iZ As Double) As Boolean
    End Function

    <DllImport("FBXImporter.dll", EntryPoint:="GetObjectRotation")> _
    Public Shared Function GetObjectRotation(ByVal ObjectIndex As Integer, ByRef iX As Double, ByRef iY As Double, ByRef iZ As Double) As Boolean
    End Function

    <DllImport("FBXImporter.dll", EntryPoint:="GetObjectScale")> _
    Public Shared Function GetObjectScale(ByVal ObjectIndex As Integer, ByRef iX As Double, ByRef iY As Double, ByRef iZ As Double) As Boolean
    End Function

    ''' <summary>
    ''' The Local getters repeat the parameter layout of the three getters above.
    ''' </summary>
    <DllImport("FBXImporter.dll", EntryPoint:="GetObjectLocalTranslation")> _
    Public Shared Function GetObjectLocalTranslation(ByVal ObjectIndex As Integer, ByRef iX As Double, ByRef iY As Double, ByRef iZ As Double) As Boolean
    End Function

    <DllImport("FBXImporter.dll", EntryPoint:="GetObjectLocalRotation")> _
    Public Shared Function GetObjectLocalRotation(ByVal ObjectIndex As Integer, ByRef iX As Double, ByRef iY As Double, ByRef iZ As Double) As Boolean
    End Function

    <DllImport("FBXImporter.dll", EntryPoint:="GetObjectLocalScale")> _
    Public Shared Function GetObjectLocalScale(ByVal ObjectIndex As Integer, ByRef iX As Double, ByRef iY As Double, ByRef iZ As Double) As Boolean
    End Function

    ''' <summary>
    ''' Sixteen separate ByRef doubles carry one 4x4 matrix, named by row and then column from M11
    ''' to M44.
    ''' </summary>
    <DllImport("FBXImporter.dll", EntryPoint:="GetObjectGlobalTransformMatrix")> _
    Public Shared Function GetObjectGlobalTransformMatrix(ByVal ObjectIndex As Integer,
                ByRef iM11 As Double, ByRef iM12 As Double, ByRef iM13 As Double, ByRef iM14 As Double,
                ByRef iM21 As Double, ByRef iM22 As Double, ByRef iM23 As Double, ByRef iM24 As Double,
                ByRef iM31 As Double, ByRef iM32 As Double, ByRef iM33 As Double, ByRef iM34 As Double,
                ByRef iM41 As Double, ByRef iM42 As Double, ByRef iM43 As Double, ByRef iM44 As Double) As Boolean
    End Function

    'Reads the Vertex values from the Polyindex and Vertexindex given
    <DllImport("FBXImporter.dll", EntryPoint:="GetObjectVertex")> _
    Public Shared Function GetObjectVertex(ByVal ObjectIndex As Integer, ByVal PolyIndex As Integer, ByVal VertexIndex As Integer,
                                           ByRef iX As Double, ByRef iY As Double, ByRef iZ As Double,
                                           ByRef inX As Double, ByRef inY As Double, ByRef inZ As Double,
                                           ByRef iU As Double, ByRef iV As Double) As Boolean
    End Function

    <DllImport("FBXImporter.dll", EntryPoint:="GetCameraCount")> _
    Public Shared Function GetCameraCount() As Integer
    End Function

    ''' <summary>
    ''' Returns through its ByRef doubles the camera position, look-at point, up vector, field of
    ''' view, roll, and near and far distances, thirteen values in all.
    ''' </summary>
    <DllImport("FBXImporter.dll", EntryPoint:="GetCameraData")> _
    Public Shared Function GetCameraData(ByVal CameraIndex As Integer, ByRef iX As Double, ByRef iY As Double,
                                         ByRef iZ As Double, ByRef iLX As Double, ByRef iLY As Double, ByRef iLZ As Double,
                                         ByRef iUpX As Double, ByRef iUpY As Double, ByRef iUpZ As Double, ByRef iFov As Double,
                                         ByRef iRoll As Double, ByRef iNear As Double, ByRef iFar As Double) As Boolean
    End Function

End Class
