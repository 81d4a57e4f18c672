' Keeps one ConnectionPool per server and database pair in a shared Hashtable and uses it to hand
' out SQL connections and to run nestable transactions by ID. BeginTransaction either joins an
' existing PoolTransaction by raising its nesting level, or opens a new connection, starts a
' SqlTransaction on it and stores it under a new ID. OpenConnection gives callers either a fresh
' connection or the connection of their active transaction. CommitTransaction only commits when
' the outermost level is reached, while RollbackTransaction ends the whole transaction at once.
' Both then dispose the connection and remove the entry, and every change to the shared tables
' happens under the module-wide lock.
Imports System.Data.SqlClient
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ExceptionManagement

#Region "class OTFTransaction"
Friend Module SqlConnectionManager
	''' <summary>
	''' Maps a key built from server and database to that pair's ConnectionPool; entries are added
	''' but never removed, so a pool lives for the life of the process.
	''' </summary>
	Private sOTFTransactions As New System.Collections.Hashtable()
	''' <summary>
	''' Guards sOTFTransactions, each pool's Available queue and ActiveTransactions table; Monitor
	''' locks are reentrant, so BeginTransaction can call OpenConnection while already holding it.
	''' </summary>
	Private oLock As New Object

	''' <summary>
	''' Turns credentials into a connection string; trusted credentials switch on integrated
	''' security and drop the SQL login and password entirely.
	''' </summary>
	Public Function BuildConnectionString(credentials As UserCredentials) As String
		If credentials Is Nothing Then
			Throw New ArgumentNullException(CharShiftDecoder.UnshiftChars("ᓞᓌ"))
		End If
		Dim s As New SqlConnectionStringBuilder
		With credentials
			s.DataSource = .Server
			s.InitialCatalog = .EntitiesDatabase
			If .Trusted Then
				s.IntegratedSecurity = True
			Else
				s.UserID = .SQLLogin
				s.Password = .Password
			End If
			' An empty Application value falls back to a fixed application name decoded at run
			' time.
			If .Application.Length > 0 Then
				s.ApplicationName = .Application
			Else
				s.ApplicationName = CharShiftDecoder.UnshiftChars("ᒪᓙᓝᓒᓏᓢᒉᒼᒺᒵᒉᒭᓊᓝᓊᒉᒼᓎᓛᓟᓒᓌᓎᓜ")
			End If
			' A 30-second connect timeout, and multiple active result sets so several readers can
			' be open on one connection.
			s.ConnectTimeout = 30
			s.MultipleActiveResultSets = True
		End With
		Return s.ConnectionString
	End Function

	''' <summary>
	''' Gets a connection
	''' </summary>
	''' <param name="server">The server</param>
	''' <param name="database">The database</param>
	''' <param name="sTransactionID">The ID of the transaction running this call</param>
	''' <param name="Transaction">The SQL transaction that the connection was created for Should be nothing if a transaction is not active</param>
	Public Function OpenConnection(server As String, database As String, sTransactionID As String, Optional ByRef Transaction As SqlTransaction = Nothing) As SqlConnection
		' With an empty transaction ID this returns an opened connection that the caller owns;
		' with an ID it returns the transaction's own connection and sets Transaction, so the
		' caller's commands must enlist in it.
		Dim conn As SqlConnection
		Dim connHash As ConnectionPool
		Dim ex As Exception
		Dim sqlEx As SqlException
		Dim OTFTran As PoolTransaction

		' Get-or-create with a second check inside the lock, so two threads seeing a missing key
		' still add only one pool (Hashtable.Add would throw on the duplicate).
		If Not sOTFTransactions.ContainsKey(CharShiftDecoder.UnshiftChars("ᓤ") & server & CharShiftDecoder.UnshiftChars("ᓦ") & database) Then
			SyncLock oLock
				If Not sOTFTransactions.ContainsKey(CharShiftDecoder.UnshiftChars("ᓤ") & server & CharShiftDecoder.UnshiftChars("ᓦ") & database) Then
					connHash = New ConnectionPool
					sOTFTransactions.Add(CharShiftDecoder.UnshiftChars("ᓤ") & server & CharShiftDecoder.UnshiftChars("ᓦ") & database, connHash)
				Else
					connHash = DirectCast(sOTFTransactions(CharShiftDecoder.UnshiftChars("ᓤ") & server & CharShiftDecoder.UnshiftChars("ᓦ") & database), ConnectionPool)
				End If
			End SyncLock
		Else
			connHash = DirectCast(sOTFTransactions(CharShiftDecoder.UnshiftChars("ᓤ") & server & CharShiftDecoder.UnshiftChars("ᓦ") & database), ConnectionPool)
		End If

		If connHash Is Nothing Then
			Throw New ArgumentNullException(CharShiftDecoder.UnshiftChars("ᒬᓘᓗᓗᓎᓌᓝᓒᓘᓗᒶᓊᓗᓊᓐᓎᓛ"), CharShiftDecoder.UnshiftChars("ᒾᓗᓊᓋᓕᓎᒉᓝᓘᒉᓛᓎᓝᓛᓒᓎᓟᓎᒉᓘᓛᒉᓌᓛᓎᓊᓝᓎᒉᓊᒉᒬᓘᓗᓗᓎᓌᓝᓒᓘᓗᒉᒶᓊᓗᓊᓐᓎᓛ"))
		End If

		' first, get a connection
		If sTransactionID = "" Then
			'No Active Transaction, Get a connection from the free queue or create a new one
			SyncLock oLock
				' The queue is shared between threads, so the count check and Dequeue must happen
				' inside the same lock.
				If connHash.Available.Count > 0 Then
					conn = connHash.Available.Dequeue
				End If
			End SyncLock
			' A queued connection that is no longer open is disposed and dropped, which forces a
			' new one to be created below.
			If conn IsNot Nothing AndAlso conn.State <> ConnectionState.Open Then
				Try
					If conn.State = ConnectionState.Broken OrElse
					 conn.State = ConnectionState.Closed Then
						conn.Dispose()
					End If
					conn = Nothing
				Catch ex
					ExceptionManager.Publish(ex)
				End Try
			End If
			If conn Is Nothing Then
				Try
					' The database argument is passed as the full connection string, so callers
					' must supply one such as BuildConnectionString produces.
					conn = New SqlConnection(database)
					conn.Open()
				Catch sqlEx

					' If we are getting some sql login error messages like cannot open database and pemission denied, then the password is expired. 
					' then change the password of the connection object to get it off the cache and then retry the transaction
					If sqlEx.Number = 18456 OrElse sqlEx.Number = 4060 OrElse sqlEx.Number = 17 Then
						If Not conn Is Nothing Then
							conn.ConnectionString = ""
							conn.Dispose()
						End If
					End If
					' The original SqlException is rethrown unchanged, so BeginTransaction can
					' still branch on its Number.
					Throw
				End Try
			End If
		Else
			'Transaction ID Available
			If connHash.ActiveTransactions.ContainsKey(sTransactionID) Then
				'Get a connection from the Active transaction, Set the Transaction
				OTFTran = DirectCast(connHash.ActiveTransactions(sTransactionID), PoolTransaction)
				' An entry whose nesting level has fallen to zero is treated like a missing one,
				' but it reports code 10600 instead of 10700.
				If OTFTran.TransactionNestingLevel > 0 Then
					Transaction = OTFTran.OTFTransaction
					conn = OTFTran.OTFTransaction.Connection
				Else
					Throw New ZalleviaDataException(10600, 250, Constants.GetTransactionNotActiveMessage(sTransactionID), "", database)
				End If
			Else
				Throw New ZalleviaDataException(10700, 250, Constants.GetTransactionNotActiveMessage(sTransactionID), "", database)
			End If
		End If
		Return conn
	End Function

	''' <summary>
	''' Returns a connection to the connection pool
	''' </summary>
	''' <param name="cn">The connection to disconnect</param>
	Public Sub CloseConnection(cn As SqlConnection)
		' Both branches end in Dispose, so the connection is never returned to the Available
		' queue; failures while disposing a broken or closed connection are published rather than
		' thrown.
		If Not cn Is Nothing Then
			If cn.State = ConnectionState.Broken OrElse
			 cn.State = ConnectionState.Closed Then
				Try
					cn.Dispose()
				Catch ex As Exception
					ExceptionManager.Publish(ex)
				End Try
			Else
				cn.Close()
				cn.Dispose()
			End If
		End If
	End Sub

	''' <summary>
	''' Looks up a transaction by ID in the pair's pool, creating the pool if needed; an unknown ID
	''' gives Nothing, which callers turn into their own errors.
	''' </summary>
	Private Function GetOTFTransaction(server As String, database As String, sTransactionID As String) As PoolTransaction
		Dim connHash As ConnectionPool
		If Not sOTFTransactions.ContainsKey(CharShiftDecoder.UnshiftChars("ᓤ") & server & CharShiftDecoder.UnshiftChars("ᓦ") & database) Then
			SyncLock oLock
				If Not sOTFTransactions.ContainsKey(CharShiftDecoder.UnshiftChars("ᓤ") & server & CharShiftDecoder.UnshiftChars("ᓦ") & database) Then
					connHash = New ConnectionPool
					sOTFTransactions.Add(CharShiftDecoder.UnshiftChars("ᓤ") & server & CharShiftDecoder.UnshiftChars("ᓦ") & database, connHash)
				Else
					connHash = DirectCast(sOTFTransactions(CharShiftDecoder.UnshiftChars("ᓤ") & server & CharShiftDecoder.UnshiftChars("ᓦ") & database), ConnectionPool)
				End If
			End SyncLock
		Else
			connHash = DirectCast(sOTFTransactions(CharShiftDecoder.UnshiftChars("ᓤ") & server & CharShiftDecoder.UnshiftChars("ᓦ") & database), ConnectionPool)
		End If

		If connHash Is Nothing Then
			Throw New ArgumentNullException(CharShiftDecoder.UnshiftChars("ᒬᓘᓗᓗᓎᓌᓝᓒᓘᓗᒶᓊᓗᓊᓐᓎᓛ"), CharShiftDecoder.UnshiftChars("ᒾᓗᓊᓋᓕᓎᒉᓝᓘᒉᓛᓎᓝᓛᓒᓎᓟᓎᒉᓘᓛᒉᓌᓛᓎᓊᓝᓎᒉᓊᒉᒬᓘᓗᓗᓎᓌᓝᓒᓘᓗᒉᒶᓊᓗᓊᓐᓎᓛ"))
		End If

		Dim Transactions As Hashtable = connHash.ActiveTransactions
		If Transactions.ContainsKey(sTransactionID) Then
			Return DirectCast(Transactions(sTransactionID), PoolTransaction)
		End If
		Return Nothing
	End Function

	''' <summary>
	''' Returns the ID of the transaction the caller is now part of, which is the ID it passed in
	''' when joining, or a newly issued one when a new transaction is started.
	''' </summary>
	Public Function BeginTransaction(server As String, database As String, IsolationLevel As IsolationLevel, reuse As Boolean, sSavePointName As String) As String
		Dim t As PoolTransaction = Nothing
		Dim connection As SqlConnection = Nothing
		Dim tries As Integer
		Try
			' With reuse set, sSavePointName is not looked up at all, so a new transaction is
			' always started even if that ID is active.
			If Not reuse Then t = GetOTFTransaction(server, database, sSavePointName)
			If t Is Nothing Then
				Dim connHash As ConnectionPool
				If Not sOTFTransactions.ContainsKey(CharShiftDecoder.UnshiftChars("ᓤ") & server & CharShiftDecoder.UnshiftChars("ᓦ") & database) Then
					SyncLock oLock
						If Not sOTFTransactions.ContainsKey(CharShiftDecoder.UnshiftChars("ᓤ") & server & CharShiftDecoder.UnshiftChars("ᓦ") & database) Then
							connHash = New ConnectionPool
							sOTFTransactions.Add(CharShiftDecoder.UnshiftChars("ᓤ") & server & CharShiftDecoder.UnshiftChars("ᓦ") & database, connHash)
						Else
							connHash = DirectCast(sOTFTransactions(CharShiftDecoder.UnshiftChars("ᓤ") & server & CharShiftDecoder.UnshiftChars("ᓦ") & database), ConnectionPool)
						End If
					End SyncLock
				Else
					connHash = DirectCast(sOTFTransactions(CharShiftDecoder.UnshiftChars("ᓤ") & server & CharShiftDecoder.UnshiftChars("ᓦ") & database), ConnectionPool)
				End If

				' The module lock is held across every retry, so no other thread can start a
				' transaction or take a pooled connection until this loop ends.
				SyncLock oLock
					' The passed-in name is replaced by the pool's next counter value, so a new
					' transaction's ID never comes from the caller.
					sSavePointName = connHash.NextTransactionId()
					Do
						Try
							connection = OpenConnection(server, database, "", Nothing)
							t = New PoolTransaction(sSavePointName, IsolationLevel, connection)
							connHash.ActiveTransactions.Add(sSavePointName, t)
							' Returning here skips IncrementNesting below, so a new transaction
							' starts at the level of 1 set in its constructor.
							Return sSavePointName

						Catch ex As SqlException
							' Errors 11 and 0 are retried: tries 1 through 4 dispose the
							' connection and loop again, and the fifth such failure throws with
							' code 310.
							If ex.Number = 11 OrElse ex.Number = 0 Then
								tries += 1
								If tries >= 5 Then
									Throw New ZalleviaDataException(-1, 310, String.Format(Constants.GetResourceString(CharShiftDecoder.UnshiftChars("ᒭᒪᒽᒪᒽᒪᒫᒵᒮᓈᒸᒹᒮᒻᒪᒽᒲᒸᒷᓈᒮᓁᒬᒮᒹᒽᒲᒸᒷ")), ex.Message), CharShiftDecoder.UnshiftChars("ᒫᓎᓐᓒᓗᒉᒽᓛᓊᓗᓜᓊᓌᓝᓒᓘᓗ"), database, ex)
								Else
									If connection IsNot Nothing Then
										connection.Dispose()
										connection = Nothing
									End If
								End If
							ElseIf ex.Number = -2 Then
								If connection IsNot Nothing Then
									connection.Dispose()
									connection = Nothing
								End If
								Throw Constants.GetSQLTimedOutException(ex, CharShiftDecoder.UnshiftChars("ᒫᓎᓐᓒᓗᒉᒽᓛᓊᓗᓜᓊᓌᓝᓒᓘᓗ"), database)
							ElseIf ex.Number = 18456 OrElse ex.Number = 4060 Then
								If connection IsNot Nothing Then
									connection.Dispose()
									connection = Nothing
								End If
								Throw New ZalleviaDataLoginException(ex.Number, 260, ex.Message, CharShiftDecoder.UnshiftChars("ᒫᓎᓐᓒᓗᒉᒽᓛᓊᓗᓜᓊᓌᓝᓒᓘᓗ"), database, ex)
							ElseIf ex.Number = 17 Then
								If connection IsNot Nothing Then
									connection.Dispose()
									connection = Nothing
								End If
								Throw New ZalleviaDataNoServerException(ex.Number, 260, ex.Message, CharShiftDecoder.UnshiftChars("ᒫᓎᓐᓒᓗᒉᒽᓛᓊᓗᓜᓊᓌᓝᓒᓘᓗ"), database, ex)
							Else
								If connection IsNot Nothing Then
									connection.Dispose()
									connection = Nothing
								End If
								Throw New ZalleviaDataException(-1, 280, String.Format(Constants.GetResourceString(CharShiftDecoder.UnshiftChars("ᒭᒪᒽᒪᒽᒪᒫᒵᒮᓈᒸᒹᒮᒻᒪᒽᒲᒸᒷᓈᒮᓁᒬᒮᒹᒽᒲᒸᒷ")), ex.Message), CharShiftDecoder.UnshiftChars("ᒫᓎᓐᓒᓗᒉᒽᓛᓊᓗᓜᓊᓌᓝᓒᓘᓗ"), database, ex)
							End If
						End Try
					Loop
				End SyncLock
			End If
			' Unspecified always joins; otherwise the levels must match, e.g. joining a
			' ReadCommitted transaction while asking for Serializable throws 10805 with both
			' numeric values.
			If IsolationLevel <> IsolationLevel.Unspecified AndAlso
			 t.OTFTransaction.IsolationLevel <> IsolationLevel Then
				Throw New ZalleviaDataException(10805, 230, Constants.GetIsolationMismatchMessage(CStr(CInt(t.OTFTransaction.IsolationLevel)), CStr(CInt(IsolationLevel))), "", database)
			Else
				' increment our level count
				t.IncrementNesting()
			End If
			Return sSavePointName
		Catch ex As SqlException
			' A SqlException that escapes the retry handling, for example from Commit-free paths
			' like the isolation check, is wrapped as 10800.
			Throw New ZalleviaDataException(10800, 250, Constants.GetResourceString(CharShiftDecoder.UnshiftChars("ᒾᒷᒪᒫᒵᒮᓈᒽᒸᓈᒫᒮᒰᒲᒷ")), "", database, ex)
		Catch ex As ZalleviaDataException
			' Errors already mapped inside the loop pass through unwrapped, keeping their own
			' codes.
			Throw
		Catch ex As Exception
			Throw New ZalleviaDataException(10810, 250, Constants.GetResourceString(CharShiftDecoder.UnshiftChars("ᒾᒷᒪᒫᒵᒮᓈᒽᒸᓈᒫᒮᒰᒲᒷ")), "", database, ex)
		End Try
	End Function

	''' <summary>
	''' Two Begins on one ID give level 2; the first Commit only drops it to 1, and the second
	''' performs the real commit and frees the slot. A level of zero or below does nothing.
	''' </summary>
	Public Sub CommitTransaction(server As String, database As String, sTransactionID As String)
		Dim t As PoolTransaction = GetOTFTransaction(server, database, sTransactionID)
		If t Is Nothing Then
			Throw New ZalleviaDataException(10610, 250, Constants.GetTransactionNotActiveMessage(sTransactionID), "", database)
		Else
			If t.TransactionNestingLevel > 1 Then
				' just decrement our top level
				t.DecrementNesting()
			ElseIf t.TransactionNestingLevel = 1 Then
				Dim connection As SqlConnection = t.OTFTransaction.Connection
				Try
					t.OTFTransaction.Commit()
				Catch ex As SqlException
					Throw New ZalleviaDataException(10850, 250, Constants.GetResourceString(CharShiftDecoder.UnshiftChars("ᒾᒷᒪᒫᒵᒮᓈᒽᒸᓈᒬᒸᒶᒶᒲᒽ")), "", database, ex)
				Catch ex As Exception
					Throw New ZalleviaDataException(10860, 250, Constants.GetResourceString(CharShiftDecoder.UnshiftChars("ᒾᒷᒪᒫᒵᒮᓈᒽᒸᓈᒬᒸᒶᒶᒲᒽ")), "", database, ex)
				Finally
					' make sure we dispose of our transaction/connection object
					CloseConnection(connection)
					' This runs even when Commit fails, so a failed commit still closes the
					' connection and removes the ID, and later calls with it get 10610.
					t.OTFTransaction.Dispose()
					' free up the transaction slot
					SyncLock oLock
						DirectCast(sOTFTransactions(CharShiftDecoder.UnshiftChars("ᓤ") & server & CharShiftDecoder.UnshiftChars("ᓦ") & database), ConnectionPool).ActiveTransactions.Remove(sTransactionID)
					End SyncLock
				End Try
			End If
		End If
	End Sub

	''' <summary>
	''' Rolls back whatever the nesting level is, so an inner rollback ends the outer transaction
	''' too, and the outer caller's later Commit fails with 10610.
	''' </summary>
	Public Sub RollbackTransaction(server As String, database As String, sTransactionID As String)
		Dim t As PoolTransaction = GetOTFTransaction(server, database, sTransactionID)
		If t Is Nothing Then
			Throw New ZalleviaDataException(10610, 250, Constants.GetTransactionNotActiveMessage(sTransactionID), "", database)
		Else
			Dim connection As SqlConnection = t.OTFTransaction.Connection
			Try
				t.OTFTransaction.Rollback()
			Catch ex As SqlException
				Throw New ZalleviaDataException(10880, 250, Constants.GetResourceString(CharShiftDecoder.UnshiftChars("ᒾᒷᒪᒫᒵᒮᓈᒽᒸᓈᒻᒸᒵᒵᒫᒪᒬᒴ")), "", database, ex)
			Catch ex As Exception
				Throw New ZalleviaDataException(10890, 250, Constants.GetResourceString(CharShiftDecoder.UnshiftChars("ᒾᒷᒪᒫᒵᒮᓈᒽᒸᓈᒻᒸᒵᒵᒫᒪᒬᒴ")), "", database, ex)
			Finally
				' make sure we dispose of our transaction/connection object
				CloseConnection(connection)
				t.OTFTransaction.Dispose()
				SyncLock oLock
					DirectCast(sOTFTransactions(CharShiftDecoder.UnshiftChars("ᓤ") & server & CharShiftDecoder.UnshiftChars("ᓦ") & database), ConnectionPool).ActiveTransactions.Remove(sTransactionID)
				End SyncLock
			End Try
		End If
	End Sub

	''' <summary>
	''' Reports 0 for an unknown ID, which matches the value of a transaction that has been fully
	''' committed or rolled back and removed.
	''' </summary>
	Public ReadOnly Property GetTransactionDepth(server As String, database As String, sTransactionID As String) As Integer
		Get
			Dim t As PoolTransaction = GetOTFTransaction(server, database, sTransactionID)
			If t Is Nothing Then
				Return 0
			Else
				Return t.TransactionNestingLevel
			End If
		End Get
	End Property

End Module

''' <summary>
''' Per server and database state: a queue of connections and the active transactions keyed by ID,
''' both created on first access.
''' </summary>
Friend Class ConnectionPool
	Private m_AvailableConnections As Queue(Of SqlConnection)
	Private m_ActiveTransactions As Hashtable
	Private currentTransactionID As Long = 0
	Private lock As New Object

	Public ReadOnly Property Available() As Queue(Of SqlConnection)
		Get
			If m_AvailableConnections Is Nothing Then
				SyncLock lock
					If m_AvailableConnections Is Nothing Then
						m_AvailableConnections = New Queue(Of SqlConnection)
					End If
				End SyncLock
			End If
			Return m_AvailableConnections
		End Get
	End Property

	Public ReadOnly Property ActiveTransactions() As Hashtable
		Get
			If m_ActiveTransactions Is Nothing Then
				SyncLock lock
					If m_ActiveTransactions Is Nothing Then
						m_ActiveTransactions = New Hashtable
					End If
				End SyncLock
			End If
			Return m_ActiveTransactions
		End Get
	End Property

	''' <summary>
	''' IDs count up from "1" per pool, so the same ID can be active for two different server and
	''' database pairs.
	''' </summary>
	Public Function NextTransactionId() As String
		SyncLock lock
			currentTransactionID += 1
		End SyncLock
		Return CStr(currentTransactionID)
	End Function
End Class

''' <summary>
''' Wraps one SqlTransaction with a nesting counter, so that repeated Begin and Commit calls on the
''' same ID share it.
''' </summary>
Friend Class PoolTransaction
	Private m_sTransactionID As String
	Private m_Transaction As SqlTransaction
	Private m_iNestingLevel As Integer = 0
	Private lock As New Object

	Public Sub New(sTransactionID As String, IsolationLevel As IsolationLevel, ByRef Connection As SqlConnection)
		m_sTransactionID = sTransactionID
		' Unspecified uses the parameterless BeginTransaction, leaving the isolation level to the
		' connection's default.
		If IsolationLevel = IsolationLevel.Unspecified Then
			m_Transaction = Connection.BeginTransaction()
		Else
			m_Transaction = Connection.BeginTransaction(IsolationLevel)
		End If
		' A new transaction counts as one open level, which the first matching Commit brings back
		' to zero.
		m_iNestingLevel = 1
	End Sub

	Public ReadOnly Property OTFTransaction() As SqlTransaction
		Get
			Return m_Transaction
		End Get
	End Property

	Public ReadOnly Property TransactionID() As String
		Get
			Return m_sTransactionID
		End Get
	End Property

	Public Sub IncrementNesting()
		SyncLock lock
			m_iNestingLevel += 1
		End SyncLock
	End Sub

	Public Sub DecrementNesting()
		SyncLock lock
			m_iNestingLevel -= 1
		End SyncLock
	End Sub

	Public ReadOnly Property TransactionNestingLevel() As Integer
		Get
			Return m_iNestingLevel
		End Get
	End Property
End Class
#End Region

Friend NotInheritable Class CharShiftDecoder
	Private Sub New()
	End Sub

	''' <summary>
	''' Builds each string by subtracting 5225 from every UTF-16 code unit, walking from the last
	''' character to the first.
	''' </summary>
	Friend Shared Function UnshiftChars(value As String) As String
		Dim chars As Char() = value.ToCharArray()
		Dim index As Integer = chars.Length
		Do While index > 0
			index -= 1
			chars(index) = ChrW(AscW(chars(index)) - 5225)
		Loop
		' Interning makes repeated decodes of the same literal, such as the pool key parts, share
		' one string instance.
		Return String.Intern(New String(chars))
	End Function
End Class
