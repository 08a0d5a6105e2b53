' Declares entry points into the native PandorasAutomation library for converting pixel data to
' and from DDS, YCoCg, a PbBmap layout and a snapped form. Each buffer is declared ByRef As Byte,
' so a caller passes the first element of a byte array and the native side receives that buffer's
' address. Most converting calls have a size function beside them, so the caller can allocate the
' destination array before the call that fills it.
Imports System.Runtime.InteropServices

Module PBA
	''' <summary>
	''' SetLastError keeps the native error code for Marshal.GetLastWin32Error, and ExactSpelling
	''' stops a search for A or W suffixed names. Width and Height go by reference so the library
	''' can write them back.
	''' </summary>
	<DllImport("PandorasAutomation.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
	Public Function AutoDdsGetUncompressedDataSize(ByRef pCompressedData As Byte, compressedDataSize As Integer, ByRef Width As Integer, ByRef Height As Integer, ByVal withAlpha As Boolean) As Integer
	End Function

	''' <summary>
	''' Source and destination buffers are each followed by their length in bytes, and Boolean flags
	''' marshal as four-byte values by default.
	''' </summary>
	<DllImport("PandorasAutomation.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
	Public Function AutoDdsUncompress(ByRef pCompressedData As Byte, compressedDataSize As Integer, ByRef pUncompressedData As Byte, uncompressedDataSize As Integer, uncompressedUseAlpha As Boolean) As Integer
	End Function

	''' <summary>
	''' Same shape as AutoDdsGetUncompressedDataSize, but it reads a PbBmap buffer.
	''' </summary>
	<DllImport("PandorasAutomation.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
	Public Function AutoDdsGetUncompressedDataSizeFromPbBmap(ByRef pPbBmapData As Byte, PbBmapDataSize As Integer, ByRef Width As Integer, ByRef Height As Integer, ByVal withAlpha As Boolean) As Integer
	End Function

	''' <summary>
	''' Its signature matches AutoDdsUncompress, so both decoders fit the same buffer handling.
	''' </summary>
	<DllImport("PandorasAutomation.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
	Public Function AutoYCoCgUncompress(ByRef pCompressedData As Byte, compressedDataSize As Integer, ByRef pUncompressedData As Byte, uncompressedDataSize As Integer, uncompressedUseAlpha As Boolean) As Integer
	End Function

	''' <summary>
	''' Unlike AutoDdsGetPbBmapDataSize, this call takes the dimensions by reference.
	''' </summary>
	<DllImport("PandorasAutomation.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
	Public Function AutoDdsGetCompressedDataSize(ByRef pWidth As Integer, ByRef pHeight As Integer, ByVal withAlpha As Boolean) As Integer
	End Function

	''' <summary>
	''' The source row stride is given apart from the width, so padded rows can be described, and
	''' source and destination each carry their own size, dimensions and alpha flag.
	''' </summary>
	<DllImport("PandorasAutomation.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
	Public Function AutoDdsCompress(ByRef pUncompressedData As Byte, uncompressedStride As Integer, uncompressedDataSize As Integer, uncompressedWidth As Integer, uncompressedHeight As Integer, uncompressedHasAlpha As Boolean, ByRef pCompressedData As Byte, compressedDataSize As Integer, compressedWidth As Integer, compressedHeight As Integer, compressedHasAlpha As Boolean, assumePremultipliedAlpha As Boolean) As Integer
	End Function

	''' <summary>
	''' Mirrors AutoDdsCompress argument for argument.
	''' </summary>
	<DllImport("PandorasAutomation.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
	Public Function AutoYCoCgCompress(ByRef pUncompressedData As Byte, uncompressedStride As Integer, uncompressedDataSize As Integer, uncompressedWidth As Integer, uncompressedHeight As Integer, uncompressedHasAlpha As Boolean, ByRef pCompressedData As Byte, compressedDataSize As Integer, compressedWidth As Integer, compressedHeight As Integer, compressedHasAlpha As Boolean, assumePremultipliedAlpha As Boolean) As Integer
	End Function

	<DllImport("PandorasAutomation.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
	Public Function AutoDdsGetPbBmapDataSize(width As Integer, height As Integer) As Integer
	End Function

	''' <summary>
	''' The alpha flag is declared Integer here while the other calls use Boolean, and both take
	''' four bytes when marshalled.
	''' </summary>
	<DllImport("PandorasAutomation.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
	Public Function AutoDdsBuildPbBmap(ByRef pUncompressedData As Byte, uncompressedStride As Integer, uncompressedDataSize As Integer, uncompressedHasAlpha As Integer, ByRef pPbBmapData As Byte, PbBmapDataSize As Integer, Width As Integer, Height As Integer) As Integer
	End Function

	''' <summary>
	''' Returns the format byte, dimensions and unsnapped size through references, and AutoSnpSnap
	''' takes these same values as inputs.
	''' </summary>
	<DllImport("PandorasAutomation.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
	Public Function AutoSnpAnalyzeSnappedData(ByRef pSnappedData As Byte, snappedDataSize As Integer, ByRef pFormat As Byte, ByRef pWidth As Integer, ByRef pHeight As Integer, ByRef pUnsnappedDataSize As Integer) As Integer
	End Function

	''' <summary>
	''' The destination size goes by reference, so it can be read and written back.
	''' </summary>
	<DllImport("PandorasAutomation.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
	Public Function AutoSnpUnsnap(ByRef pSnappedData As Byte, snappedDataSize As Integer, ByRef pUnsnappedData As Byte, ByRef unsnappedDataSize As Integer) As Integer
	End Function

	<DllImport("PandorasAutomation.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
	Public Function AutoSnpGetSnappedDataSize(unsnappedDataSize As Integer) As Integer
	End Function

	''' <summary>
	''' snappedDataSize goes by value with the destination buffer, while pSnappedSize is written
	''' through its reference.
	''' </summary>
	<DllImport("PandorasAutomation.dll", CharSet:=CharSet.Ansi, ExactSpelling:=True, SetLastError:=True)>
	Public Function AutoSnpSnap(ByRef pUnsnappedData As Byte, unsnappedDataSize As Integer, format As Byte, width As Integer, height As Integer, ByRef pSnappedData As Byte, snappedDataSize As Integer, ByRef pSnappedSize As Integer) As Integer
	End Function
End Module
