Module NvidiaWarpBlend

    ''' <summary>
    ''' One mesh point. It maps a desktop position to a texture position and is written out as six
    ''' floats in the order DesktopX, DesktopY, TextureU, TextureV, R, Q.
    ''' </summary>
    Private Class Vertex
        Public DesktopX As Single
        Public DesktopY As Single
        Public TextureU As Single
        Public TextureV As Single
        ''' <summary>
        ''' R and Q keep these defaults, because the constructor sets only the first four fields.
        ''' </summary>
        Public R As Single = 0.0
        Public Q As Single = 1.0
        ''' <summary>
        ''' Initializes a new instance of the Vertex class. A vertex is a point in the desktop space
        ''' which maps to a point in the texture space. This point includes both texture coordinates.
        ''' </summary>
        ''' <param name="TargetX">x coordinate of the desktop space</param>
        ''' <param name="TargetY">y coordinate of the desktop space</param>
        ''' <param name="U">u coordinate of the texture space</param>
        ''' <param name="V">v coordinate of the texture space</param>
        Public Sub New(ByVal TargetX As Single, ByVal TargetY As Single, ByVal U As Single, ByVal V As Single)
            DesktopX = TargetX
            DesktopY = TargetY
            TextureU = U
            TextureV = V
        End Sub

    End Class

    ''' <summary>
    ''' Initializes communication with the NVWrapper dll and the NVAPI API.
    ''' </summary>
    ''' <returns>returns an integer that indicates wether the initialization was succesful 
    ''' (return value = 1) or not (return value = NVWrapper's error number)</returns>
    Public Declare Function NvwInitialize Lib "NvApiWrapper.dll" () As Integer
    ''' <summary>
    ''' This command returns the number of active GPUs span by the program. When running in 
    ''' Surround mode, be sure all one configures all 3 monitors to be handled by a single GPU 
    ''' in NVIDIA Control Panel as Surround might remain disabled otherwise. GPUs driving 
    ''' single displays only cannot be spanned at this moment.
    ''' </summary>
    ''' <returns>returns the number of active GPUs</returns>
    Public Declare Function NvwGetGpuCount Lib "NvApiWrapper.dll" () As Integer
    ''' <summary>
    ''' Gets the output ID of all the available outputs in gpuIndex-th GPU. It is not the display 
    ''' ID of the a particular display. The first monitor connected has Output ID of 0, the 
    ''' second is 1 and so on.
    ''' </summary>
    ''' <param name="gpuIndex">a GPU index</param>
    ''' <returns>returns an integer containing a bitmask of output IDs available on the given device,
    ''' bit number indicates the output ID (ex: bit 1 = output ID 1)</returns>
    Public Declare Function NvwGetActiveOutputsMask Lib "NvApiWrapper.dll" (ByVal gpuIndex As Integer) As UInt32
    ''' <summary>
    ''' Gets the output ID of all the available outputs in gpuIndex-th GPU.
    ''' </summary>
    ''' <param name="gpuIndex">a GPU index</param>
    ''' <param name="pIdArray">a pointer to detected output codes</param>
    ''' <param name="arraySize">the size of pIdArray</param>
    ''' <returns>returns true when a new array of detected displays is available, false otherwise</returns>
    Public Declare Function NvwGetActiveOutputIds Lib "NvApiWrapper.dll" (ByVal gpuIndex As Integer, ByRef pIdArray As UInt32, ByVal arraySize As Integer) As Boolean
    ''' <summary>
    ''' Gets the associated display Id of the outputID in the array given by NvwGetActiveOutputs.
    ''' Each GPU needs the associated display Id so that we can get or set that GPU Ouput's 
    ''' associated display's parameters. The first monitor connected has Output ID of 0, the 
    ''' second is 1 and so on.
    ''' </summary>
    ''' <param name="gpuIndex">a GPU index</param>
    ''' <param name="outputId">an Output ID</param>
    ''' <param name="pDisplayId">the associated DisplayID, output parameter</param>
    ''' <returns>returns 0 when successful, number of error otherwise</returns>
    Public Declare Function NvwGetDisplayIdFromGpuAndOutputId Lib "NvApiWrapper.dll" (ByVal gpuIndex As Integer, ByVal outputId As Integer, ByRef pDisplayId As UInt32) As Integer
    ''' <summary>
    ''' Gets the associated display name of the NVIDIA display. This is necessary in order to know 
    ''' which display is which as the name helps us identify between them.
    ''' </summary>
    ''' <param name="displayId">an Id associated to the display, generally obtain from 
    ''' NvwGetDisplayIdFromGpuAndOutputdw</param>
    ''' <param name="pName">a pointer to the display's name (ex: MONITOR\\DELA014\\{4D36E96E-E325-11CE-BFC1-08002BE10318}\\0019)</param>
    ''' <param name="arraySize">the size of pName</param>
    ''' <returns>returns 0 when successful, number of error otherwise</returns>
    Public Declare Function NvwGetAssociatedNvidiaDisplayName Lib "NvApiWrapper.dll" (ByVal displayId As UInt32, ByRef pName As Byte, ByVal arraySize As Integer) As Integer
    ''' <summary>
    ''' Enumerates various display settings for a specific displayid to be passed as out parameters.
    ''' Do not take the positional information to be the same as the monitor's arrangement in the 
    ''' Windows's Display Properties Panel to be the same. In NVIDIA's position reference system, 
    ''' origin starts in the primary display and the direction is the same as in the DirectX 
    ''' coordinate system.
    ''' </summary>
    ''' <param name="displayId">an Id associated to the display, generally obtain from 
    ''' NvwGetDisplayIdFromGpuAndOutputId</param>
    ''' <param name="pPosX">x position output</param>
    ''' <param name="pPosY">y position output</param>
    ''' <param name="pWidth">width output</param>
    ''' <param name="pHeight">height output</param>
    ''' <returns>returns true when successful, false otherwise</returns>
    Public Declare Function NvwEnumDisplaySettings Lib "NvApiWrapper.dll" (ByVal displayId As UInt32, ByRef pPosX As Integer, ByRef pPosY As Integer, ByRef pWidth As Integer, ByRef pHeight As Integer) As Boolean
    ''' <summary>
    ''' Gets a display's desktop and scanout rectangles.
    ''' </summary>
    ''' <param name="displayId">an Id associated to the display, generally obtained from NvwGetDisplayIdFromGpuAndOutputId</param>
    ''' <param name="pDesktopRect">an array of four elements that will contain a desktop rectangle (x, y, x+width, y+height)</param>
    ''' <param name="pScanoutRect">an array of four elements that will contain a scanout rectangle (x, y, x+width, y+height)</param>
    ''' <returns>returns 0 when successful, number of error otherwise</returns>
    Public Declare Function NvwGetScanoutConfiguration Lib "NvApiWrapper.dll" (ByVal displayId As UInt32, ByRef pDesktopRect As Integer, ByRef pScanoutRect As Integer) As Integer
    ''' <summary>
    ''' Sets Intensity Texture of the NVIDIA API. Usually the size of the two inputs must be 
    ''' exactly the same because the texture will map 1 for one in the monitor's pixels. However, 
    ''' this might change in future patches. This intensity texture will modulate the final output 
    ''' of the program (the warp and blend combined, if it was done) to the monitor's display 
    ''' through the frame buffer. The param offsetChannels notes which channel will have the 
    ''' offset operation. If all offset is stored in one channel, then it will modulate all the 
    ''' other two channels. If a given offset is stored in two channels, it will modulate the 
    ''' third channel. Example: intensity = 1 and if offset is stored in channel R, then 
    ''' R = 1-Offset.R for all pixels. If offset is stored in channel G and B, then R = 1 * 
    ''' intensity and G = 1- Offset.G and B = 1- Offset.B. If you infer from the example, you 
    ''' can find that if offset is stored in all three channels RGB, all of them will be 
    ''' modulated normally. The number of RGB channels is 3.
    ''' </summary>
    ''' <param name="displayId">an Id associated to the display, generally obtained from NvwGetDisplayIdFromGpuAndOutputId</param>
    ''' <param name="width">width of the intensity texture</param>
    ''' <param name="height">height of the intensity texture</param>
    ''' <param name="pIntensityTexture">a pointer to an array of floating point values containing the 
    ''' contents of the intensity texture</param>
    ''' <param name="offsetChannels">the offset operation channels define which of R, G or B channel will
    ''' manipulate the offset values</param>
    ''' <param name="pOffset">in case one wishes to mimic the 3x3 matrix that sets the offset for each 
    ''' channel as separately texture value, this parameter exists. It is an array of 3 elements at 
    ''' most (R=[0], G=[1] and B=[2])</param>
    ''' <param name="pIsSticky">set to true to make this setting persistent even after the program has 
    ''' ended and shared by other apps such as control panel</param>
    ''' <returns>returns 0 when successful, number of error otherwise</returns>
    Public Declare Function NvwSetIntensity Lib "NvApiWrapper.dll" (ByVal displayId As UInt32, ByVal width As Integer, ByVal height As Integer, ByRef pIntensityTexture As Single, ByVal offsetChannels As Integer, ByRef pOffset As Single, ByRef pIsSticky As Boolean) As Integer
    ''' <summary>
    ''' Resets Intensity texture back to default value of 1 (no modulating effect).
    ''' </summary>
    ''' <param name="displayId">an Id associated to the display, generally obtain from NvwGetDisplayIdFromGpuAndOutputId</param>
    ''' <param name="width">width of the intensity texture</param>
    ''' <param name="height">height of the intensity texture</param>
    ''' <returns>returns 0 when successful, number of error otherwise</returns>
    Public Declare Function NvwResetIntensity Lib "NvApiWrapper.dll" (ByVal displayId As UInt32, ByVal width As Integer, ByVal height As Integer) As Integer

    ''' <summary>
    ''' Sets Warping information for the NVIDIA required by the NVIDIA API in order to perform 
    ''' warping. This warping will be mapped according to the bounds of the given desktop space 
    ''' in the choosen display or monitor. If vertexArray is empty, it will not map anywhere, so 
    ''' be careful about that. The vertex array contains the warping data, which is basically a 
    ''' 2D array converted into a 1D array of points in the form of [x, y, u, v, r, q] (or 
    ''' desktop x, desktop y, u texture, v texture, third elementary (0), fourth elementary (1)). 
    ''' Hence, the only flexibility that we have online is the desktop space boundaries. 
    ''' Although this is very useful for controlling zones of warping with nice properties, they 
    ''' can be obtained statically. Remember that it is required to warp in some area of the 
    ''' desktop space if the application is that way, because otherwise some warpings will not 
    ''' activate, as a native NVIDIA warp must be always attached to some sort of warping.
    ''' </summary>
    ''' <param name="displayId">an Id associated to the display, generally obtained from NvwGetDisplayIdFromGpuAndOutputId</param>
    ''' <param name="osRectX">starting x position in desktop space (original space)</param>
    ''' <param name="osRectY">starting y position in desktop space (original space)</param>
    ''' <param name="osRectWidth">width of desktop space</param>
    ''' <param name="osRectHeight">height of desktop space</param>
    ''' <param name="pVertexArray">a coordinate transformation image for the warp, must have exactly 
    ''' the same width and height dimensions and the exact same vector parameters of the intensity 
    ''' textures</param>
    ''' <param name="vertexCount">the number of vertices described in the vertex array</param>
    ''' <param name="vertexFormat">can have only 1 as a value, in fact, the 1st parameters of the 
    ''' vector in the transformation image are the coordinates (x, y) and the 2nd are the texture (u, v), 
    ''' more may be implemented later.</param>
    ''' <param name="pIsSticky">set to true to make this setting persistent even after the program 
    ''' has ended and shared by other apps such as control panel</param>
    ''' <returns>returns 0 when successful, number of error otherwise</returns>
    Public Declare Function NvwSetWarping Lib "NvApiWrapper.dll" (ByVal displayId As UInt32, ByVal osRectX As Integer, ByVal osRectY As Integer, ByVal osRectWidth As Integer, ByVal osRectHeight As Integer, ByRef pVertexArray As Single, ByVal vertexCount As Integer, ByVal vertexFormat As Integer, ByRef pIsSticky As Boolean) As Integer
    ''' <summary>
    ''' Resets Warping back to default value (no warping).
    ''' </summary>
    ''' <param name="displayId">an Id associated to the display, generally obtain from NvwGetDisplayIdFromGpuAndOutputId</param>
    ''' <param name="osRectX">starting x position in desktop space (original space)</param>
    ''' <param name="osRectY">starting y position in desktop space (original space)</param>
    ''' <param name="osRectWidth">width of desktop space</param>
    ''' <param name="osRectHeight">height of desktop space</param>
    ''' <returns>returns 0 when successful, number of error otherwise</returns>
    Public Declare Function NvwResetWarping Lib "NvApiWrapper.dll" (ByVal displayId As UInt32, ByVal osRectX As Integer, ByVal osRectY As Integer, ByVal osRectWidth As Integer, ByVal osRectHeight As Integer) As Integer

    ''' <summary>
    ''' Initializes the wrapper, then walks each GPU's active outputs. For the first output that has
    ''' a display, it builds a triangle mesh from the OutP grid and sends it as that display's warp.
    ''' </summary>
    Public Sub ApplyNVWarping()
        NvwInitialize()
        Dim posX As Integer, posY As Integer, width As Integer, height As Integer
        Dim x As Integer, i As Integer
        Dim displayId As UInt32
        Dim m_NVOutputsArray() As UInt32
        ' When NvwGetGpuCount returns 0 or less, this loop does not run and no warp is sent.
        For i = 0 To NvwGetGpuCount() - 1
            ' A fresh zeroed buffer for each GPU keeps IDs from the previous GPU out of the
            ' zero-terminated scan below.
            ReDim m_NVOutputsArray(31)
            ' If the native call throws, for example because the DLL cannot be loaded, the buffer
            ' stays all zeros and the scan below exits at once.
            Try
                ' Passing the first element ByRef gives the native side a pointer to the whole
                ' buffer. The 32 must stay equal to the ReDim size above.
                NvwGetActiveOutputIds(i, m_NVOutputsArray(0), 32)
            Catch ex As Exception

            End Try
            ' Scans at most 32 slots, the size of the buffer.
            For x = 0 To 31
                'Whenever a GPU output is found (as in FOR break...) that is connected to a display
                If m_NVOutputsArray(x) = 0 Then Exit For

                ' CType to Integer throws OverflowException for an output ID above
                ' Integer.MaxValue.
                NvwGetDisplayIdFromGpuAndOutputId(i, CType(m_NVOutputsArray(x), Integer), displayId)
                ' Four elements each, because the wrapper writes x, y, x+width and y+height into
                ' each array.
                Dim m_NVDesktopRectArray(3) As Integer
                Dim m_NVScanoutRectArray(3) As Integer
                NvwGetScanoutConfiguration(displayId, m_NVDesktopRectArray(0), m_NVScanoutRectArray(0))
                ' posX, posY, width and height are in NVIDIA's position system, with its origin at
                ' the primary display. They become the desktop rectangle that the mesh is mapped
                ' to.
                NvwEnumDisplaySettings(displayId, posX, posY, width, height)
                ' Collection is 1-based, which is why the copy loop below runs from 1 to Count.
                Dim carray As Collection = New Collection
                ' Each cell reads the points at u+1 and v+1, so OutP must hold ResolutionX+1 by
                ' ResolutionY+1 points. Each cell adds 6 vertices. For example, a 10 x 8 grid
                ' gives 80 cells, 480 vertices and 2880 floats.
                For v As Integer = 0 To TorlaBex.ResolutionY - 1
                    For u As Integer = 0 To TorlaBex.ResolutionX - 1
                        ' U is scaled to WarpWidth, and V is flipped so that v=0 lands at
                        ' WarpHeight. For example, WarpHeight=1080 and v=0.25 give 1080 - 270 =
                        ' 810.
                        Dim m As New Vertex(TorlaBex.OutP(u, v).x, TorlaBex.OutP(u, v).y, TorlaBex.OutP(u, v).u * TorlaBex.WarpWidth, TorlaBex.WarpHeight - TorlaBex.OutP(u, v).v * TorlaBex.WarpHeight)
                        Dim mUR As New Vertex(TorlaBex.OutP(u, v + 1).x, TorlaBex.OutP(u, v + 1).y, TorlaBex.OutP(u, v + 1).u * TorlaBex.WarpWidth, TorlaBex.WarpHeight - TorlaBex.OutP(u, v + 1).v * TorlaBex.WarpHeight)
                        Dim mLL As New Vertex(TorlaBex.OutP(u + 1, v).x, TorlaBex.OutP(u + 1, v).y, TorlaBex.OutP(u + 1, v).u * TorlaBex.WarpWidth, TorlaBex.WarpHeight - TorlaBex.OutP(u + 1, v).v * TorlaBex.WarpHeight)
                        Dim mLR As New Vertex(TorlaBex.OutP(u + 1, v).x, TorlaBex.OutP(u + 1, v).y, TorlaBex.OutP(u + 1, v).u * TorlaBex.WarpWidth, TorlaBex.WarpHeight - TorlaBex.OutP(u + 1, v).v * TorlaBex.WarpHeight)

                        Dim m2 As New Vertex(TorlaBex.OutP(u, v + 1).x, TorlaBex.OutP(u, v + 1).y, TorlaBex.OutP(u, v + 1).u * TorlaBex.WarpWidth, TorlaBex.WarpHeight - TorlaBex.OutP(u, v + 1).v * TorlaBex.WarpHeight)
                        Dim m2UR As New Vertex(TorlaBex.OutP(u + 1, v + 1).x, TorlaBex.OutP(u + 1, v + 1).y, TorlaBex.OutP(u + 1, v + 1).u * TorlaBex.WarpWidth, TorlaBex.WarpHeight - TorlaBex.OutP(u + 1, v + 1).v * TorlaBex.WarpHeight)

                        ' The vertices are added three per triangle. The corners (u,v), (u,v+1),
                        ' (u+1,v) form the first triangle, and (u+1,v), (u,v+1), (u+1,v+1) form
                        ' the second. Reordering these Add calls changes which points form each
                        ' triangle.
                        carray.Add(m)
                        carray.Add(mUR)
                        carray.Add(mLL)
                        carray.Add(mLR)
                        carray.Add(m2)
                        carray.Add(m2UR)


                    Next
                Next
                ' The array holds six floats per vertex, in the [x, y, u, v, r, q] layout. VB
                ' declares the upper bound, hence the -1. When the grid yields no vertices, the
                ' array is empty and vertexarray(0) below throws IndexOutOfRangeException.
                Dim vertexarray(carray.Count * 6 - 1) As Single
                ' Running write index into the flat array. It ends at carray.Count * 6.
                Dim [cint] As Integer = 0
                For v As Integer = 1 To carray.Count
                    vertexarray([cint]) = CType(carray(v), Vertex).DesktopX
                    [cint] += 1
                    vertexarray([cint]) = CType(carray(v), Vertex).DesktopY
                    [cint] += 1
                    vertexarray([cint]) = CType(carray(v), Vertex).TextureU
                    [cint] += 1
                    vertexarray([cint]) = CType(carray(v), Vertex).TextureV
                    [cint] += 1
                    ' R and Q are always 0 and 1 here, because the constructor never sets them.
                    vertexarray([cint]) = CType(carray(v), Vertex).R
                    [cint] += 1
                    vertexarray([cint]) = CType(carray(v), Vertex).Q
                    [cint] += 1
                Next

                ' Left False, so per the declaration the warp is not kept after the program ends.
                Dim pisSticky As Boolean
                ' vertexCount is the number of vertices, not the number of floats. Format 1
                ' matches the six-float layout built above. The first element is passed ByRef so
                ' the native side receives the buffer's address.
                NvwSetWarping(displayId, posX, posY, width, height, vertexarray(0), carray.Count, 1, pisSticky)
                ' Returns after the first output that has a display, so no later output or GPU is
                ' visited.
                Exit Sub
            Next
        Next

    End Sub

    ''' <summary>
    ''' Uses the same enumeration as ApplyNVWarping, but does not stop early. Warping is reset on
    ''' every active output of every GPU, stopping per GPU at the first zero ID.
    ''' </summary>
    Public Sub NVResetDesktop()
        ' Other Nvw calls follow, so the wrapper is initialized first.
        NvwInitialize()
        Dim posX As Integer, posY As Integer, width As Integer, height As Integer
        Dim x As Integer, i As Integer
        Dim displayId As UInt32
        Dim m_NVOutputsArray() As UInt32
        For i = 0 To NvwGetGpuCount() - 1
            ReDim m_NVOutputsArray(31)
            Try
                NvwGetActiveOutputIds(i, m_NVOutputsArray(0), 32)
            Catch ex As Exception

            End Try
            For x = 0 To 31
                'Whenever a GPU output is found (as in FOR break...) that is connected to a display
                If m_NVOutputsArray(x) = 0 Then Exit For

                NvwGetDisplayIdFromGpuAndOutputId(i, CType(m_NVOutputsArray(x), Integer), displayId)
                Dim m_NVDesktopRectArray(3) As Integer
                Dim m_NVScanoutRectArray(3) As Integer
                NvwGetScanoutConfiguration(displayId, m_NVDesktopRectArray(0), m_NVScanoutRectArray(0))
                NvwEnumDisplaySettings(displayId, posX, posY, width, height)
                ' The reset uses the same desktop rectangle that NvwEnumDisplaySettings reports,
                ' just as ApplyNVWarping passes it to NvwSetWarping.
                NvwResetWarping(displayId, posX, posY, width, height)

            Next
        Next

    End Sub

End Module
