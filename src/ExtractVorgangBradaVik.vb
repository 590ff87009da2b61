' Imports XML order files from an "in" folder, books each one as an order through ImportVorgang,
' and then moves the source file to the sibling "ok" or "nok" folder. LoadFile and
' LoadAllFilesInFolder run LoadFileNonUIThread on the caller's thread, while LoadFileBackground
' runs it on a new thread. A per-instance list of started paths keeps a path from being imported
' twice. Booked orders go to the interface, to FormStart.ListPopUps and to the NewOrderLoaded
' event. Failures are logged, mailed and added to FormStart.ListErrors.
Imports IntraSell_DLL
Imports IntraSell_Net_Base
Imports System.IO
Imports IntraSell_Net_Web_Data_DLL
Imports System.Text
Imports System.Runtime.Remoting.Messaging
Imports ZalmeDor.ServiceSMS
Imports System.Threading

Public Class ExtractVorgangBradaVik
	''' <summary>
	''' Each path is added before its import runs and is never removed, so a path that failed into
	''' "nok" also counts as loaded.
	''' </summary>
	Private geladeneDataien As New List(Of String)
	Dim importVorgang As New ImportVorgang
	''' <summary>
	''' The event is shared, so handlers get orders from every instance. It is raised on the thread
	''' that ran the import, which is the new thread when LoadFileBackground is used.
	''' </summary>
	Public Shared Event NewOrderLoaded(ByVal order As ExternalOrder)
	Public Sub LoadFile(ByVal filename As String, ByVal system As String, ByVal interfaceSchnittstelle As InterfaceSchnittstelle, ByVal rethrowException As Boolean)
		LoadFileNonUIThread(filename, system, interfaceSchnittstelle, rethrowException)
	End Sub
	Public Sub LoadFileBackground(ByVal filename As String, ByVal system As String, ByVal interfaceSchnittstelle As InterfaceSchnittstelle, ByVal rethrowException As Boolean)
		Dim args As New LoadFileArgs
		args.filename = filename
		args.system = system
		args.interfaceSchnittstelle = interfaceSchnittstelle
		args.rethrowException = rethrowException
		' The call returns at once and does not wait for the import.
		Dim t As New Thread(Sub() LoadFileNonUIThreadTask(args))
		t.Start()
	End Sub

	Private Sub LoadFileNonUIThreadTask(ByVal args As LoadFileArgs)
		LoadFileNonUIThread(args.filename, args.system, args.interfaceSchnittstelle, args.rethrowException)
	End Sub

	Public Sub LoadFileNonUIThread(ByVal filename As String, ByVal system As String, ByVal interfaceSchnittstelle As InterfaceSchnittstelle, ByVal rethrowException As Boolean)
		Try
			WriteLog(system & "-> Lade Datei " & filename)
			' The path must contain "\in\" because the "ok" and "nok" targets are built by
			' replacing that segment.
			If filename.Contains("\in\") = False Then
				Throw New Exception(String.Format("Die Datei {0} ist nicht im Verzeichnis 'in'!", filename))
			End If
			' A repeated path is not imported again. Its source is deleted only when a file of
			' that name already exists in "ok" or "nok"; otherwise it is left in place.
			If geladeneDataien.Contains(filename) Then
				Dim fileok As String = filename.Replace("\in\", "\ok\")
				If File.Exists(fileok) Then
					WriteLog(system & "-> Lösche Datei " & filename & ", weil bereits in OK.")
					File.Delete(filename)
				End If
				Dim filenok As String = filename.Replace("\in\", "\nok\")
				If File.Exists(filenok) Then
					WriteLog(system & "-> Lösche Datei " & filename & ", weil bereits in NOK.")
					File.Delete(filename)
				End If
				Exit Sub
			End If
			geladeneDataien.Add(filename)

			Dim fileInfo As New FileInfo(filename)
			' This relative "in" folder under the working directory holds the copy that the import
			' reads.
			If (Not (Directory.Exists(("in")))) Then
				Directory.CreateDirectory(("in"))
			End If
			CreateSourceMoveDirectories(filename)

			' For example, "C:\inbox\in\a.xml" with working directory "D:\app" gives
			' "D:\app\in\a.xml". When the source already is that path, nothing is copied.
			Dim filenameExternal As String = Path.Combine(Directory.GetCurrentDirectory(), "in", fileInfo.Name)
			If filenameExternal <> filename Then
				If File.Exists(filenameExternal) Then File.Delete(filenameExternal)
				File.Copy(filename, filenameExternal)
			End If

			' "a.xml" gives "a". Every ".xml" in the name is removed, not only the extension.
			Dim externerAuftrag As String = fileInfo.Name.Replace(".xml", "")

			Dim intraSellAuftrag As dsVorgang.buchvorgangRow = CreateAuftrag(filenameExternal, system)
			If interfaceSchnittstelle IsNot Nothing Then
				' Without an interface, or when no row comes back, the order is still booked but
				' nobody is notified.
				If Not FunctionsDB.IsNull(intraSellAuftrag) Then
					interfaceSchnittstelle.OrderImportiert(intraSellAuftrag)
					Dim order As New ExternalOrder With
					{
						.externalFile = filenameExternal,
						.externalOrderId = externerAuftrag,
						.system = system,
						.intraSellOrder = intraSellAuftrag,
						.interfaceSchnittstelle = interfaceSchnittstelle
					}

					FormStart.ListPopUps.Add(order)
					RaiseEvent NewOrderLoaded(order)
				End If
			End If

			WriteLog(system & "-> OK " & filename)
			' The original file is moved, not the working copy, and it replaces any earlier file
			' of that name in "ok".
			Dim fileok2 As String = filename.Replace("\in\", "\ok\")
			If File.Exists(fileok2) Then File.Delete(fileok2)
			File.Move(filename, fileok2)
		Catch ex As Exception
			Dim e As String = String.Format("Datei {0} vom System {1} konnte nicht verarbeitet werden. Ursache: {2}.", filename, system, ex.Message)
			FormStart.ListErrors.Add(e)
			Dim sb As New StringBuilder
			sb.AppendLine(system & "-> ERROR:" & e)
			sb.AppendLine(system & "-> ERROR:" & ex.Message)
			sb.AppendLine(system & "-> ERROR:" & ex.StackTrace)
			' A missing or locked file must not stop the mail and the move to "nok" below.
			Try
				sb.AppendLine(system & "-> ERROR:" & File.ReadAllText(filename))
			Catch eRead As Exception
				sb.AppendLine(system & "-> ERROR:" & eRead.Message)
			End Try
			If ex.InnerException IsNot Nothing Then
				sb.AppendLine(system & "-> ERROR:" & ex.InnerException.Message)
				sb.AppendLine(system & "-> ERROR:" & ex.InnerException.StackTrace)
			End If
			WriteLog(sb.ToString)
			Try
				Dim nachricht As New KundenNotifizierung
				' The mail subject is the "FIRMA" value followed by the error text.
				nachricht.EmailBetreff = VarValue("FIRMA") & " " & e
				nachricht.Nachricht = sb.ToString
				ErrorMailer.SendSync(nachricht)
			Catch eSms As Exception
				WriteLog(system & "-> ERROR:" & eSms.Message)
			End Try
			Try
				WriteLog(system & "-> NOK " & filename)
				Dim filenok2 As String = filename.Replace("\in\", "\nok\")
				' An older file of the same name in "nok" is replaced, as in "ok".
				If File.Exists(filename) AndAlso File.Exists(filenok2) Then File.Delete(filenok2)
				File.Move(filename, filenok2)
				File.Delete(filename)
			Catch e1 As Exception
				WriteLog(system & "-> ERROR:" & e1.Message)
			End Try

			' The exception is rethrown only after logging, mailing and the move to "nok".
			' LoadAllFilesInFolder passes True so that its own handler sees the error.
			If rethrowException Then Throw ex
		End Try
	End Sub


	''' <summary>
	''' The schema is inferred from the file itself. The external order id comes from the file name,
	''' and a null result is possible, as the check in LoadFileNonUIThread expects.
	''' </summary>
	Public Function CreateAuftrag(kopiertFilename As String, system As String) As dsVorgang.buchvorgangRow
		Dim ds As New DataSet
		ds.ReadXml(kopiertFilename, XmlReadMode.InferSchema)

		Dim fileInfo As New FileInfo(kopiertFilename)
		Dim externerAuftrag As String = fileInfo.Name.Replace(".xml", "")

		Return importVorgang.buchVorgang_Create_Auftrag(ds, system, externerAuftrag)
	End Function

	Private Sub CreateSourceMoveDirectories(ByVal path As String)
		' Mono gives the folder with "/", so it is turned back into the program's "\".
		Dim dir As String = IO.Path.GetDirectoryName(path).Replace("/", "\")
		' The same rule as the moves, e.g. "C:\inbox\in" gives "C:\inbox\ok\" and "C:\inbox\nok\".
		Dim dirOk As String = (dir & "\").Replace("\in\", "\ok\")
		If (Not (Directory.Exists(dirOk))) Then
			Directory.CreateDirectory(dirOk)
		End If
		Dim dirNok As String = (dir & "\").Replace("\in\", "\nok\")
		If (Not (Directory.Exists(dirNok))) Then
			Directory.CreateDirectory(dirNok)
		End If
	End Sub

	''' <summary>
	''' A failing file is logged and passed to HandleAppError, and the loop then goes on with the
	''' next file. The File.Exists check skips files that disappeared after listing.
	''' </summary>
	Public Sub LoadAllFilesInFolder(ByVal sourceFolder As String, ByVal system As String, ByVal interfaceSchnittstelle As InterfaceSchnittstelle)
		Dim auftraege As String() = ListFilesInFolder(sourceFolder, False, "xml")
		For Each auftrag As String In auftraege
			If File.Exists(auftrag) Then
				Try
					If auftrag IsNot Nothing Then LoadFile(auftrag, system, interfaceSchnittstelle, True)
				Catch ex As Exception
					WriteLog(ex)
					HandleAppError(ex, Nothing, True)
				End Try
			End If
		Next
	End Sub

	''' <summary>
	''' Carries the four parameters into the thread started by LoadFileBackground.
	''' </summary>
	Public Class LoadFileArgs
		Public Property filename As String
		Public Property system As String
		Public Property interfaceSchnittstelle As InterfaceSchnittstelle
		Public Property rethrowException As Boolean
	End Class
End Class
