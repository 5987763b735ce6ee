Imports System.Reflection
Imports System.IO
Imports System.Resources


''' <summary>
''' Only Shared members. The private constructor prevents creating instances.
''' </summary>
Public Class Helpers
	Private Sub New()
	End Sub

	''' <summary>
	''' Create a folder if not already present
	''' </summary>
	Public Shared Sub CreateFolderRecursive(path As String)
		' CreateDirectory also creates missing parent folders and does nothing for an existing
		' folder, so the Exists check only skips the call.
		If (Not Directory.Exists(path)) Then
			Directory.CreateDirectory(path)
		End If
	End Sub

	Private Shared Function GetEmbadedResourceFullName(asm As Assembly, respath As String) As String
		' Matches by suffix after a dot, ignoring case, so "logo.png" finds
		' "MyApp.Images.logo.png". If several names match, the first in manifest order wins. No
		' match gives Nothing.
		Return asm.GetManifestResourceNames().FirstOrDefault(Function(p) p.EndsWith($".{respath}", StringComparison.OrdinalIgnoreCase))
	End Function

	''' <summary>
	''' Get Assembly resource stream
	''' </summary>
	''' <param name="assembl"></param>
	''' <param name="EmbededResourcefileName"></param>
	''' <param name="bThrowExceptionIfNotFound"></param>
	''' <returns></returns>
	Public Shared Function GetAssemblyResourceStream(assembl As Assembly, EmbededResourcefileName As String, Optional bThrowExceptionIfNotFound As Boolean = True) As Stream
		' bThrowExceptionIfNotFound also governs a null assembly. False returns Nothing instead of
		' throwing.
		If assembl Is Nothing Then
			If bThrowExceptionIfNotFound Then
				Throw New NullReferenceException($"Assembly argument is null in GetAssemblyResourceStream")
			Else
				Return Nothing
			End If
		End If
		Dim rname = GetEmbadedResourceFullName(assembl, EmbededResourcefileName)
		If String.IsNullOrEmpty(rname) Then
			If bThrowExceptionIfNotFound Then
				Throw New MissingManifestResourceException($"Can't find embedded resource in entry or calling assembly {assembl.FullName}: {EmbededResourcefileName}")
			Else
				Return Nothing
			End If
		End If

		Dim stream = assembl.GetManifestResourceStream(rname)
		' A listed name that yields no stream throws regardless of bThrowExceptionIfNotFound.
		If stream Is Nothing Then Throw New MissingManifestResourceException($"Missing resource file in assembly {assembl.FullName}: {EmbededResourcefileName}")

		stream.Seek(0, SeekOrigin.Begin)
		Return stream
	End Function

	''' <summary>
	''' Get stream from EmbededResource
	''' Note that StreamReader.ReadToEnd() leaves the stream in the end so You have to either close it or call .Seek(0, SeekOrigin.Begin)
	''' The entry assembly is searched first and the calling assembly later.
	''' </summary>
    ''' <param name="EmbededResourcefileName">Embeded reasource name
    '''   get from Assembly.GetManifestResourceNames() </param>
    ''' <returns>Stream or throws MissingManifestResourceException if resource not found</returns>
    Public Shared Function GetEntryOrCallingAssemblyResourceStream(EmbededResourcefileName As String, Optional bThrowExceptionIfNotFound As Boolean = True) As Stream
		Dim stream As Stream = Nothing

		Dim asm = Assembly.GetEntryAssembly()
		' GetEntryAssembly is Nothing when managed code is entered from unmanaged code, so fall
		' back to the calling assembly.
		If asm Is Nothing Then asm = Assembly.GetCallingAssembly()
		Dim rname = GetEmbadedResourceFullName(asm, EmbededResourcefileName)
		If String.IsNullOrEmpty(rname) Then
			' Not found in the entry assembly, so retry in the calling assembly. Any error message
			' then names the calling assembly.
			asm = Assembly.GetCallingAssembly()
			rname = GetEmbadedResourceFullName(asm, EmbededResourcefileName)
		End If

		If String.IsNullOrEmpty(rname) Then
			If bThrowExceptionIfNotFound Then
				Throw New MissingManifestResourceException($"Can't find embedded resource in entry or calling assembly {asm.FullName}: {EmbededResourcefileName}")
			Else
				Return Nothing
			End If
		End If

		stream = asm.GetManifestResourceStream(rname)
		' Throws even when bThrowExceptionIfNotFound is False.
		If stream Is Nothing Then Throw New MissingManifestResourceException($"Missing resource file in entry or calling assembly {asm.FullName}: {EmbededResourcefileName}")

		stream.Seek(0, SeekOrigin.Begin)
		Return stream
	End Function

	''' <summary>
	''' Get stream from calling assembly EmbededResource
	''' Note that StreamReader.ReadToEnd() leaves the stream in the end so You have to either close it or call .Seek(0, SeekOrigin.Begin)
	''' </summary>
    ''' <param name="EmbededResourcefileName">Embeded reasource filename in calling assembly
    '''   get from Assembly.GetManifestResourceNames() </param>
    ''' <returns>Stream or throws MissingManifestResourceException if resource not found</returns>
    Public Shared Function GetCallingAssemblyResourceStream(EmbededResourcefileName As String) As Stream
		Dim stream As Stream = Nothing

		Dim asm = Assembly.GetCallingAssembly()
		Dim rname = GetEmbadedResourceFullName(asm, EmbededResourcefileName)

		If String.IsNullOrEmpty(rname) Then Throw New MissingManifestResourceException($"Can't find embedded resource in calling assembly {asm.FullName}: {EmbededResourcefileName}")

		stream = asm.GetManifestResourceStream(rname)
		If stream Is Nothing Then Throw New MissingManifestResourceException($"Missing resource file in calling assembly {asm.FullName}: {EmbededResourcefileName}")

		stream.Seek(0, SeekOrigin.Begin)
		Return stream
	End Function

	''' <summary>
	''' Get stream from entry assembly EmbededResource
	''' Note that StreamReader.ReadToEnd() leaves the stream in the end so You have to either close it or call .Seek(0, SeekOrigin.Begin)
	''' </summary>
    ''' <param name="EmbededResourcefileName">Embeded reasource filename in entry assembly
    '''   get from Assembly.GetManifestResourceNames() </param>
    ''' <returns>Stream or throws MissingManifestResourceException if resource not found</returns>
    Public Shared Function GetEntryAssemblyResourceStream(EmbededResourcefileName As String) As Stream
		Dim stream As Stream = Nothing

		Dim asm = Assembly.GetEntryAssembly()
		If asm Is Nothing Then Throw New MissingManifestResourceException($"Can't find embedded resource, no entry assembly: {EmbededResourcefileName}")
		Dim rname = GetEmbadedResourceFullName(asm, EmbededResourcefileName)

		If String.IsNullOrEmpty(rname) Then Throw New MissingManifestResourceException($"Can't find embedded resource in entry assembly {asm.FullName}: {EmbededResourcefileName}")

		stream = asm.GetManifestResourceStream(rname)
		If stream Is Nothing Then Throw New MissingManifestResourceException($"Missing resource file in entry assembly {asm.FullName}: {EmbededResourcefileName}")

		stream.Seek(0, SeekOrigin.Begin)
		Return stream
	End Function

	''' <summary>
	''' Read all stream data to the array of bytes.
	''' </summary>
	''' <returns>Array of bytes</returns>
	''' <remarks>https://stackoverflow.com/questions/221925/creating-a-byte-array-from-a-stream</remarks>
	Public Shared Function ReadAllBytes(stream As IO.Stream) As Byte()
		' Reads until Read returns 0, so it does not depend on Length and works on streams that
		' cannot report one.
		Try
			Dim buf = New Byte(4095) {}
			Dim bytesRead = 0
			' Reading starts at the stream's current position. Earlier bytes are not included.
			Dim chunk = stream.Read(buf, bytesRead, buf.Length - bytesRead)

			While (chunk > 0)
				bytesRead += chunk
				If bytesRead = buf.Length Then
					' When the buffer is exactly full, one probe byte decides between growing and
					' stopping. A 4096-byte stream therefore returns its original buffer with no
					' copy.
					Dim nextByte = stream.ReadByte()

					' If the end of the stream is reached, 
					' the value of nextByte will be -1, 
					' and the loop will end. 
					If nextByte <> -1 Then
						' Capacity doubles from 4096 to 8192, 16384 and so on, and the probe byte
						' is stored at bytesRead.
						Dim temp = New Byte(buf.Length * 2 - 1) {}
						Buffer.BlockCopy(buf, 0, temp, 0, buf.Length)
						Buffer.SetByte(temp, bytesRead, CByte(nextByte))
						buf = temp
						bytesRead += 1
					End If
				End If

				' After an exact fit the count is 0, so Read returns 0 and the loop ends.
				chunk = stream.Read(buf, bytesRead, buf.Length - bytesRead)
			End While

			ReadAllBytes = buf
			' Trims to the bytes actually read: 5000 bytes leave an 8192 buffer, which is copied
			' into a 5000-byte result. An empty stream gives a zero-length array.
			If buf.Length <> bytesRead Then
				Dim result = New Byte(bytesRead - 1) {}
				Buffer.BlockCopy(buf, 0, result, 0, bytesRead)
				ReadAllBytes = result
			End If
		Finally

		End Try
	End Function

	''' <summary>
	''' Read text from a stream completely. 
	''' </summary>
	''' <param name="stream"></param>
	''' <returns></returns>
	Public Shared Function ReadAllText(stream As Stream) As String
		Try
			' The reader is never disposed, so the stream stays open for the caller. It reads from
			' the current position and detects encoding from a byte order mark, otherwise using
			' UTF-8.
			Dim sr As New StreamReader(stream)
			Return sr.ReadToEnd()
		Finally
		End Try
	End Function


End Class
