Option Strict On
Option Explicit On

Imports System.Messaging
Imports Tormevo.Framework.Exceptions

Namespace Network

    ''' <summary>
    ''' Facade pattern class for common MSMQ operations
    ''' </summary>
    ''' <remarks></remarks>
    Public NotInheritable Class MSMQ

#Region " Functions "

    ''' <summary>
    ''' Checks to see if the queue is empty
    ''' </summary>
    ''' <param name="QueueLocation">Queue to read from</param>
    ''' <returns>Boolean indicating whether the queue is empty (false) or has at least one message (true)</returns>
    ''' <remarks></remarks>
    Public Shared Function IsEmpty(ByVal QueueLocation As String) As Boolean
      'Ensure a queue location was provided
      If String.IsNullOrEmpty(QueueLocation) Then
        Throw New ArgumentNullException("QueueLocation cannot be Nothing or empty.")
      End If

      Try
        'Ensure queue location is valid
        If Not MessageQueue.Exists(QueueLocation) Then
          'Invalid queue location
          Throw New InvalidQueueLocationException()
        End If
      Catch ae As ArgumentException
        'Invalid queue location
        Throw New InvalidQueueLocationException()
      End Try

      Dim Queue As MessageQueue
      Dim Message As Message

      'Get queue reference
      Queue = New MessageQueue(QueueLocation)
      Message = New Message()

      'Get queue reference
      Queue = New MessageQueue(QueueLocation)

      Try
        'Peek the first message in the queue with the minimum time necessary
        Message = Queue.Peek(New TimeSpan(0, 0, 0, 0, 500))

      Catch MQex As MessageQueueException
        'Queue is empty
        Return True
      Finally
        'Dispose MessageQueue object
        Message.Dispose()
        Queue.Dispose()
      End Try

      Return (Message Is Nothing)
    End Function
    ''' <summary>
    ''' Returns the number of messages in the queue
    ''' </summary>
    ''' <param name="QueueLocation">Queue to read from</param>
    ''' <remarks>Calculating the number of messages in the queue requires enumerating all messages in the queue.  This is a relatively expensive operation, so it may not be suitable for top-level message loops.  It is faster to check if the queue is empty instead using IsEmpty()</remarks>
    ''' <returns>Integer containing the number of messages in the queue.</returns>
    Public Shared Function MessageCount(ByVal QueueLocation As String) As Integer
      'Ensure a queue location was provided
      If String.IsNullOrEmpty(QueueLocation) Then
        Throw New ArgumentNullException("QueueLocation cannot be Nothing or empty.")
      End If

      Try
        'Ensure queue location is valid
        If Not MessageQueue.Exists(QueueLocation) Then
          'Invalid queue location
          Throw New InvalidQueueLocationException()
        End If
      Catch ae As ArgumentException
        'Invalid queue location
        Throw New InvalidQueueLocationException()
      End Try

      Dim Queue As MessageQueue

      'Get queue reference
      Queue = New MessageQueue(QueueLocation)

      Try
        'Enumerate all messages in the queue
        Return Queue.GetAllMessages.Length
      Finally
        Queue.Dispose()
      End Try

    End Function

    ''' <summary>
    ''' Remove all messages from a queue
    ''' </summary>
    ''' <param name="QueueLocation">Queue to read from</param>
    ''' <remarks></remarks>
    Public Shared Sub Purge(ByVal QueueLocation As String)
      'Ensure a queue location was provided
      If String.IsNullOrEmpty(QueueLocation) Then
        Throw New ArgumentNullException("QueueLocation cannot be Nothing or empty.")
      End If

      Try
        'Ensure queue location is valid
        If Not MessageQueue.Exists(QueueLocation) Then
          'Invalid queue location
          Throw New InvalidQueueLocationException()
        End If
      Catch ae As ArgumentException
        'Invalid queue location
        Throw New InvalidQueueLocationException()
      End Try

      Dim Queue As MessageQueue

      'Get queue reference
      Queue = New MessageQueue(QueueLocation)

      Try
        'Purge the queue of all messages
        Queue.Purge()
      Finally
        Queue.Dispose()
      End Try
    End Sub

    ''' <summary>
    ''' Gets references to all queues on a machine
    ''' </summary>
    ''' <param name="MachineName">Name of the computer</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetAllQueuesByMachine(ByVal MachineName As String) As MessageQueue()
      'Ensure the machine name field was submitted
      If String.IsNullOrEmpty(MachineName) Then
        Throw New ArgumentNullException("MachineName cannot be Nothing or empty.")
      End If

      'Load all private queues on the machine
      Dim PrivateQueuesOnMachine() As MessageQueue = MessageQueue.GetPrivateQueuesByMachine(MachineName)

      'Load all public queues on the machine
      Dim PublicQueuesOnMachine() As MessageQueue = MessageQueue.GetPublicQueuesByMachine(MachineName)

      'Copy all the messagequeues into an aggregate array to return
      Dim ReturnValue(PrivateQueuesOnMachine.Length + PublicQueuesOnMachine.Length - 1) As MessageQueue
      Array.Copy(PrivateQueuesOnMachine, ReturnValue, PrivateQueuesOnMachine.Length)
      Array.Copy(PublicQueuesOnMachine, 0, ReturnValue, PrivateQueuesOnMachine.Length, PublicQueuesOnMachine.Length)

      'Return the complete MessageQueue list
      Return ReturnValue

    End Function

    ''' <summary>
    ''' Read the top message from the queue, removing it from the queue
    ''' </summary>
    ''' <param name="QueueLocation">Queue to read from</param>
    ''' <returns>Message Object at the specified queue</returns>
    ''' <remarks>The message body format must be BINARY</remarks>
    Public Shared Function ReadQueue(ByVal QueueLocation As String) As Message
      'Ensure a queue location was provided
      If String.IsNullOrEmpty(QueueLocation) Then
        Throw New ArgumentNullException("QueueLocation cannot be Nothing or empty.")
      End If

      Return ReadMessageFromQueue(QueueLocation, New BinaryMessageFormatter)
    End Function

    ''' <summary>
    ''' Read the top message from the queue, assume the message format is XML
    ''' </summary>
    ''' <param name="QueueLocation">Queue to read from</param>
    ''' <param name="TargetTypes">Array of types expected in the queue</param>
    ''' <returns>Message Object at the specified queue</returns>
    ''' <remarks>The body of the queue must contain serializable objects of the type specified.</remarks>
    Public Shared Function ReadQueueXml(ByVal QueueLocation As String, ByVal TargetTypes() As Type) As Message
      'Ensure a queue location was provided
      If String.IsNullOrEmpty(QueueLocation) Then
        Throw New ArgumentNullException("QueueLocation cannot be Nothing or empty.")
      End If

      'Ensure one or more types was submitted
      If TargetTypes Is Nothing Then
        Throw New ArgumentNullException("TargetTypes cannot be Nothing.")
      End If

      Return ReadMessageFromQueue(QueueLocation, New XmlMessageFormatter(TargetTypes))
    End Function

    ''' <summary>
    ''' Read all of the messages from the MSMQ (PEEK).
    ''' </summary>
    ''' <param name="QueueLocation">Queue to read from</param>
    ''' <remarks></remarks>
    Public Shared Function ReadAllMessages(ByVal QueueLocation As String) As List(Of Message)
      'Ensure a queue location was provided
      If String.IsNullOrEmpty(QueueLocation) Then
        Throw New ArgumentNullException("QueueLocation cannot be Nothing or empty.")
      End If

      Try
        'Ensure queue exists at the specified location
        If Not MessageQueue.Exists(QueueLocation) Then
          'Invalid queue location
          Throw New InvalidQueueLocationException()
        End If
      Catch ae As ArgumentException
        'Invalid queue location
        Throw New InvalidQueueLocationException()
      End Try


      Return ReadAllMessages(New MessageQueue(QueueLocation))

    End Function

    ''' <summary>
    ''' Read all of the messages from the MSMQ (PEEK).
    ''' </summary>
    ''' <param name="Queue">Instance of message queue to read from</param>
    ''' <remarks></remarks>
    Public Shared Function ReadAllMessages(ByVal Queue As MessageQueue) As List(Of Message)
      'Ensure a queue location was provided
      If IsNothing(Queue) Then
        Throw New ArgumentNullException("Queue cannot be Nothing.")
      End If

      Dim Messages As New List(Of Message)

      Dim QueueEnumerator As System.Messaging.MessageEnumerator = Queue.GetMessageEnumerator2()

      ' load results into list
      While QueueEnumerator.MoveNext()
        Messages.Add(QueueEnumerator.Current)
      End While

      Return Messages

    End Function

    ''' <summary>
    ''' Write a BinaryFormatter MSMQ Message to the specified queue
    ''' </summary>
    ''' <param name="QueueLocation">Queue to write to</param>
    ''' <param name="MessageBody">Message Body</param>
    ''' <remarks>The body must contain serializable objects in order for this formatter to function properly.</remarks>
    Public Shared Sub WriteToQueue(ByVal QueueLocation As String, ByVal MessageBody As Object)
      'Ensure a queue location was provided
      If String.IsNullOrEmpty(QueueLocation) Then
        Throw New ArgumentNullException("QueueLocation cannot be Nothing or empty.")
      End If

      'Ensure a MessageBody was provided
      If MessageBody Is Nothing Then
        Throw New ArgumentNullException("MessageBody cannot be Nothing.")
      End If

      WriteMessageToQueue(QueueLocation, MessageBody, New BinaryMessageFormatter, EncryptionAlgorithm.None, MessagePriority.Normal)
    End Sub

    ''' <summary>
    ''' Write a BinaryFormatter MSMQ Message to the specified queue with a priority
    ''' </summary>
    ''' <param name="QueueLocation">Queue to write to</param>
    ''' <param name="MessageBody">Message Body</param>
    ''' <param name="Priority">Message Priority</param>
    ''' <remarks>The body must contain serializable objects in order for this formatter to function properly.</remarks>
    Public Shared Sub WriteToQueue(ByVal QueueLocation As String, ByVal MessageBody As Object, ByVal Priority As MessagePriority)
      'Ensure a queue location was provided
      If String.IsNullOrEmpty(QueueLocation) Then
        Throw New ArgumentNullException("QueueLocation cannot be Nothing or empty.")
      End If

      'Ensure a MessageBody was provided
      If MessageBody Is Nothing Then
        Throw New ArgumentNullException("MessageBody cannot be Nothing.")
      End If

      WriteMessageToQueue(QueueLocation, MessageBody, New BinaryMessageFormatter, EncryptionAlgorithm.None, Priority)
    End Sub

    ''' <summary>
    ''' Write a BinaryFormatter MSMQ Message to the specified queue.  Message contents is encrypted using the provided algorithm
    ''' </summary>
    ''' <param name="QueueLocation">Queue to write to</param>
    ''' <param name="MessageBody">Message Body</param>
    ''' <param name="EncryptionAlgorithm">Encryption Algorithm</param>
    ''' <remarks>The body must contain serializable objects in order for this formatter to function properly.</remarks>
    Public Shared Sub WriteToQueue(ByVal QueueLocation As String, ByVal MessageBody As Object, ByVal EncryptionAlgorithm As EncryptionAlgorithm)
      'Ensure a queue location was provided
      If String.IsNullOrEmpty(QueueLocation) Then
        Throw New ArgumentNullException("QueueLocation cannot be Nothing or empty.")
      End If

      'Ensure a MessageBody was provided
      If MessageBody Is Nothing Then
        Throw New ArgumentNullException("MessageBody cannot be Nothing.")
      End If

      WriteMessageToQueue(QueueLocation, MessageBody, New BinaryMessageFormatter, EncryptionAlgorithm, MessagePriority.Normal)
    End Sub

    ''' <summary>
    ''' Write a BinaryFormatter MSMQ Message to the specified queue with a priority.  Message contents is encrypted using the provided algorithm
    ''' </summary>
    ''' <param name="QueueLocation">Queue to write to</param>
    ''' <param name="MessageBody">Message Body</param>
    ''' <param name="Priority">Message Priority</param>
    ''' <param name="EncryptionAlgorithm">Encryption Algorithm</param>
    ''' <remarks>The body must contain serializable objects in order for this formatter to function properly.</remarks>
    Public Shared Sub WriteToQueue(ByVal QueueLocation As String, ByVal MessageBody As Object, ByVal Priority As MessagePriority, ByVal EncryptionAlgorithm As EncryptionAlgorithm)
      'Ensure a queue location was provided
      If String.IsNullOrEmpty(QueueLocation) Then
        Throw New ArgumentNullException("QueueLocation cannot be Nothing or empty.")
      End If

      'Ensure a MessageBody was provided
      If MessageBody Is Nothing Then
        Throw New ArgumentNullException("MessageBody cannot be Nothing.")
      End If

      WriteMessageToQueue(QueueLocation, MessageBody, New BinaryMessageFormatter, EncryptionAlgorithm, Priority)
    End Sub

    ''' <summary>
    ''' Write an XmlMessageFormatter MSMQ Message to the specified queue
    ''' </summary>
    ''' <param name="QueueLocation">Queue to write to</param>
    ''' <param name="MessageBody">Message Body</param>
    ''' <remarks>See WriteMessageToQueue for implementation details</remarks>
    Public Shared Sub WriteToQueueXml(ByVal QueueLocation As String, ByVal MessageBody As Object)
      'Ensure a queue location was provided
      If String.IsNullOrEmpty(QueueLocation) Then
        Throw New ArgumentNullException("QueueLocation cannot be Nothing or empty.")
      End If

      'Ensure a body was provided
      If MessageBody Is Nothing Then
        Throw New ArgumentNullException("MessageBody cannot be Nothing.")
      End If

      WriteMessageToQueue(QueueLocation, MessageBody, New XmlMessageFormatter, EncryptionAlgorithm.None, MessagePriority.Normal)

    End Sub

    ''' <summary>
    ''' Write an XmlMessageFormatter MSMQ Message to the specified queue with a priority
    ''' </summary>
    ''' <param name="QueueLocation">Queue to write to</param>
    ''' <param name="MessageBody">Message Body</param>
    ''' <param name="Priority">Message Priority</param>
    ''' <remarks>See WriteMessageToQueue for implementation details</remarks>
    Public Shared Sub WriteToQueueXml(ByVal QueueLocation As String, ByVal MessageBody As Object, ByVal Priority As MessagePriority)
      'Ensure a queue location was provided
      If String.IsNullOrEmpty(QueueLocation) Then
        Throw New ArgumentNullException("QueueLocation cannot be Nothing or empty.")
      End If

      'Ensure a body was provided
      If MessageBody Is Nothing Then
        Throw New ArgumentNullException("MessageBody cannot be Nothing.")
      End If

      WriteMessageToQueue(QueueLocation, MessageBody, New XmlMessageFormatter, EncryptionAlgorithm.None, Priority)

    End Sub


    ''' <summary>
    ''' Write an XmlMessageFormatter MSMQ Message to the specified queue.  Message contents is encrypted using the provided algorithm
    ''' </summary>
    ''' <param name="QueueLocation">Queue to write to</param>
    ''' <param name="MessageBody">Message Body</param>
    ''' <param name="EncryptionAlgorithm">Encryption Algorithm</param>
    ''' <remarks>See WriteMessageToQueue for implementation details</remarks>
    Public Shared Sub WriteToQueueXml(ByVal QueueLocation As String, ByVal MessageBody As Object, ByVal EncryptionAlgorithm As EncryptionAlgorithm)
      'Ensure a queue location was provided
      If String.IsNullOrEmpty(QueueLocation) Then
        Throw New ArgumentNullException("QueueLocation cannot be Nothing or empty.")
      End If

      'Ensure a body was provided
      If MessageBody Is Nothing Then
        Throw New ArgumentNullException("MessageBody cannot be Nothing.")
      End If

      WriteMessageToQueue(QueueLocation, MessageBody, New XmlMessageFormatter, EncryptionAlgorithm, MessagePriority.Normal)

    End Sub

    ''' <summary>
    ''' Write an XmlMessageFormatter MSMQ Message to the specified queue with a priority.  Message contents is encrypted using the provided algorithm
    ''' </summary>
    ''' <param name="QueueLocation">Queue to write to</param>
    ''' <param name="MessageBody">Message Body</param>
    ''' <param name="Priority">Message Priority</param>
    ''' <param name="EncryptionAlgorithm">Encryption Algorithm</param>
    ''' <remarks>See WriteMessageToQueue for implementation details</remarks>
    Public Shared Sub WriteToQueueXml(ByVal QueueLocation As String, ByVal MessageBody As Object, ByVal Priority As MessagePriority, ByVal EncryptionAlgorithm As EncryptionAlgorithm)
      'Ensure a queue location was provided
      If String.IsNullOrEmpty(QueueLocation) Then
        Throw New ArgumentNullException("QueueLocation cannot be Nothing or empty.")
      End If

      'Ensure a body was provided
      If MessageBody Is Nothing Then
        Throw New ArgumentNullException("MessageBody cannot be Nothing.")
      End If

      WriteMessageToQueue(QueueLocation, MessageBody, New XmlMessageFormatter, EncryptionAlgorithm, Priority)

    End Sub

    ''' <summary>
    ''' Create a new transaction
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CreateTransaction() As MessageQueueTransaction
      Dim newTrans As New MessageQueueTransaction
      newTrans.Begin()
      Return newTrans
    End Function

    Public Shared Sub CommitTransaction(ByVal Transaction As MessageQueueTransaction)
      If Transaction Is Nothing Then
        Throw New ArgumentNullException("Transaction parameter cannot be nothing.")
      End If

      Transaction.Commit()
    End Sub

    Public Shared Sub RollbackTransaction(ByVal Transaction As MessageQueueTransaction)
      If Transaction Is Nothing Then
        Throw New ArgumentNullException("Transaction", "Transaction cannot be Nothing.")
      End If

      Transaction.Abort()
    End Sub

    ''' <summary>
    ''' Write a BinaryFormatter MSMQ Message to the specified queue
    ''' </summary>
    ''' <param name="QueueLocation">Queue to write to</param>
    ''' <param name="MessageBody">Message Body</param>
    ''' <param name="Transaction">Transaction to use</param>
    ''' <remarks>The body must contain serializable objects in order for this formatter to function properly.</remarks>
    Public Shared Sub WriteToQueue(ByVal QueueLocation As String, ByVal MessageBody As Object, ByVal Transaction As MessageQueueTransaction)
      WriteMessageToQueue(QueueLocation, MessageBody, New BinaryMessageFormatter, EncryptionAlgorithm.None, Transaction)
    End Sub

    ''' <summary>
    ''' Write a BinaryFormatter MSMQ Message to the specified queue
    ''' </summary>
    ''' <param name="QueueLocation">Queue to write to</param>
    ''' <param name="MessageBody">Message Body</param>
    ''' <param name="EncryptionAlgorithm">Encryption algorithm to use</param>
    ''' <param name="Transaction">Transaction to use</param>
    ''' <remarks>The body must contain serializable objects in order for this formatter to function properly.</remarks>
    Public Shared Sub WriteToQueue(ByVal QueueLocation As String, ByVal MessageBody As Object, ByVal EncryptionAlgorithm As EncryptionAlgorithm, ByVal Transaction As MessageQueueTransaction)
      'Ensure a queue location was provided
      If String.IsNullOrEmpty(QueueLocation) Then
        Throw New ArgumentNullException("QueueLocation cannot be Nothing or empty.")
      End If

      'Ensure a MessageBody was provided
      If MessageBody Is Nothing Then
        Throw New ArgumentNullException("MessageBody cannot be Nothing.")
      End If

      WriteMessageToQueue(QueueLocation, MessageBody, New BinaryMessageFormatter, EncryptionAlgorithm, Transaction)
    End Sub

    ''' <summary>
    ''' Write an XmlMessageFormatter MSMQ Message to the specified queue
    ''' </summary>
    ''' <param name="QueueLocation">Queue to write to</param>
    ''' <param name="MessageBody">Message Body</param>
    ''' <param name="Transaction">Transaction to use</param>
    ''' <remarks>See WriteMessageToQueue for implementation details</remarks>
    Public Shared Sub WriteToQueueXml(ByVal QueueLocation As String, ByVal MessageBody As Object, ByVal Transaction As MessageQueueTransaction)
      'Ensure a queue location was provided
      If String.IsNullOrEmpty(QueueLocation) Then
        Throw New ArgumentNullException("QueueLocation cannot be Nothing or empty.")
      End If

      'Ensure a body was provided
      If MessageBody Is Nothing Then
        Throw New ArgumentNullException("MessageBody cannot be Nothing.")
      End If

      WriteMessageToQueue(QueueLocation, MessageBody, New XmlMessageFormatter, EncryptionAlgorithm.None, Transaction)

    End Sub

    ''' <summary>
    ''' Write an XmlMessageFormatter MSMQ Message to the specified queue
    ''' </summary>
    ''' <param name="QueueLocation">Queue to write to</param>
    ''' <param name="MessageBody">Message Body</param>
    ''' <param name="EncryptionAlgorithm">Encryption algorithm to use</param>
    ''' <param name="Transaction">Transaction to use</param>
    ''' <remarks>See WriteMessageToQueue for implementation details</remarks>
    Public Shared Sub WriteToQueueXml(ByVal QueueLocation As String, ByVal MessageBody As Object, ByVal EncryptionAlgorithm As EncryptionAlgorithm, ByVal Transaction As MessageQueueTransaction)
      'Ensure a queue location was provided
      If String.IsNullOrEmpty(QueueLocation) Then
        Throw New ArgumentNullException("QueueLocation cannot be Nothing or empty.")
      End If

      'Ensure a body was provided
      If MessageBody Is Nothing Then
        Throw New ArgumentNullException("MessageBody cannot be Nothing.")
      End If

      WriteMessageToQueue(QueueLocation, MessageBody, New XmlMessageFormatter, EncryptionAlgorithm, Transaction)

    End Sub

    ''' <summary>
    ''' Write a BinaryFormatter Batch of Messages to the specified queue
    ''' </summary>
    ''' <param name="QueueLocation">Queue to write to</param>
    ''' <param name="Messages">An array of Message Bodies</param>
    ''' <remarks>The body must contain serializable objects in order for this formatter to function properly.</remarks>
    Public Shared Sub WriteToQueue(ByVal QueueLocation As String, ByVal Messages As List(Of Message))
      'Ensure a queue location was provided
      If String.IsNullOrEmpty(QueueLocation) Then
        Throw New ArgumentNullException("QueueLocation cannot be Nothing or empty.")
      End If

      'Ensure a List of MessageBodies exists
      If Messages Is Nothing Then
        Throw New ArgumentNullException("Messages cannot be Nothing.")
      End If

      'This batching function writes a list of bodies to a queue using the same transaction
      ' to ensure that either all or none of the items are written to the queue
      Dim tx As New MessageQueueTransaction
      tx.Begin()
      Try
        For Each message As Message In Messages
          WriteMessageToQueue(QueueLocation, message.Body, New BinaryMessageFormatter, EncryptionAlgorithm.None, tx)
        Next
        tx.Commit()
      Catch
        tx.Abort()
        Throw
      End Try
    End Sub

    ''' <summary>
    ''' Write a BinaryFormatter Batch of Messages to the specified queue
    ''' </summary>
    ''' <param name="QueueLocation">Queue to write to</param>
    ''' <param name="Messages">An array of Message Bodies</param>
    ''' <remarks>The body must contain serializable objects in order for this formatter to function properly.</remarks>
    Public Shared Sub WriteToQueue(ByVal QueueLocation As String, ByVal Messages As List(Of Message), ByVal EncryptionAlgorithm As EncryptionAlgorithm)
      'Ensure a queue location was provided
      If String.IsNullOrEmpty(QueueLocation) Then
        Throw New ArgumentNullException("QueueLocation", "QueueLocation cannot be Nothing or empty.")
      End If

      'Ensure a List of MessageBodies exists
      If Messages Is Nothing Then
        Throw New ArgumentNullException("Messages", "Messages cannot be Nothing.")
      End If

      'This batching function writes a list of bodies to a queue using the same transaction
      ' to ensure that either all or none of the items are written to the queue
      Dim tx As New MessageQueueTransaction
      tx.Begin()
      Try
        For Each message As Message In Messages
          WriteMessageToQueue(QueueLocation, message.Body, New BinaryMessageFormatter, EncryptionAlgorithm, tx)
        Next
        tx.Commit()
      Catch
        tx.Abort()
        Throw
      End Try
    End Sub

    ''' <summary>
    ''' Write an XmlMessageFormatter Batch of Messages to the specified queue
    ''' </summary>
    ''' <param name="QueueLocation">Queue to write to</param>
    ''' <param name="Messages">An array of Messages</param>
    ''' <remarks>See WriteMessageToQueue for implementation details</remarks>
    Public Shared Sub WriteToQueueXml(ByVal QueueLocation As String, ByVal Messages As List(Of Message))
      'Ensure a queue location was provided
      If String.IsNullOrEmpty(QueueLocation) Then
        Throw New ArgumentNullException("QueueLocation cannot be Nothing or empty.")
      End If

      'Ensure a List of Messages was provided
      If Messages Is Nothing Then
        Throw New ArgumentNullException("Messages cannot be Nothing.")
      End If

      'This batching function writes a list of bodies to a queue using the same transaction
      ' to ensure that either all or none of the items are written to the queue
      Dim tx As New MessageQueueTransaction
      tx.Begin()
      Try
        For Each message As Message In Messages
          WriteMessageToQueue(QueueLocation, message.Body, New XmlMessageFormatter(New Type() {message.Body.GetType}), EncryptionAlgorithm.None, tx)
        Next
        tx.Commit()
      Catch
        tx.Abort()
        Throw
      End Try
    End Sub

    ''' <summary>
    ''' Write an XmlMessageFormatter Batch of Messages to the specified queue
    ''' </summary>
    ''' <param name="QueueLocation">Queue to write to</param>
    ''' <param name="Messages">An array of Messages</param>
    ''' <remarks>See WriteMessageToQueue for implementation details</remarks>
    Public Shared Sub WriteToQueueXml(ByVal QueueLocation As String, ByVal Messages As List(Of Message), ByVal EncryptionAlgorithm As EncryptionAlgorithm)
      'Ensure a queue location was provided
      If String.IsNullOrEmpty(QueueLocation) Then
        Throw New ArgumentNullException("QueueLocation cannot be Nothing or empty.")
      End If

      'Ensure a List of Messages was provided
      If Messages Is Nothing Then
        Throw New ArgumentNullException("Messages cannot be Nothing.")
      End If

      'This batching function writes a list of bodies to a queue using the same transaction
      ' to ensure that either all or none of the items are written to the queue
      Dim tx As New MessageQueueTransaction
      tx.Begin()
      Try
        For Each message As Message In Messages
          WriteMessageToQueue(QueueLocation, message.Body, New XmlMessageFormatter(New Type() {message.Body.GetType}), EncryptionAlgorithm, tx)
        Next
        tx.Commit()
      Catch
        tx.Abort()
        Throw
      End Try
    End Sub

#End Region

#Region " Private Functions "

    ''' <summary>
    ''' Read the top message from the queue
    ''' </summary>
    ''' <param name="QueueLocation">Queue to read from</param>
    ''' <param name="Formatter">Implementation of MSMQ Formatter to use when handling the message body</param>
    ''' <returns>Message Object at the specified queue</returns>
    ''' <remarks>Options for Formatter include BinaryMessageFormatter, XmlMessageFormatter</remarks>
    Private Shared Function ReadMessageFromQueue(ByVal QueueLocation As String, ByVal Formatter As System.Messaging.IMessageFormatter) As Message
      'Ensure a queue location was provided
      If String.IsNullOrEmpty(QueueLocation) Then
        Throw New ArgumentNullException("QueueLocation")
      End If

      Try
        'Ensure queue location is valid
        If Not MessageQueue.Exists(QueueLocation) Then
          'Invalid queue location
          Throw New InvalidQueueLocationException()
        End If
      Catch ae As ArgumentException
        'Invalid queue location
        Throw New InvalidQueueLocationException()
      End Try


      Dim Queue As MessageQueue
      Dim Message As Message

      'Get queue reference
      Queue = New MessageQueue(QueueLocation)
      ' define our message body format (priority and encryption algorithm are not returned by default)
      Queue.MessageReadPropertyFilter.Priority = True
      Queue.MessageReadPropertyFilter.EncryptionAlgorithm = True
      Queue.Formatter = Formatter

      Message = New Message()

      'Read the first message in the queue with a 500 millisecond timeout
      Message = Queue.Receive(New TimeSpan(0, 0, 0, 0, 500))

      Return Message
    End Function

    ''' <summary>
    ''' Write a Message to the specified queue on a machine
    ''' </summary>
    ''' <param name="QueueLocation">Queue to write to</param>
    ''' <param name="MessageBody">Message Body</param>
    ''' <param name="Formatter">Message Formatter</param>
    ''' <param name="EncryptionAlgorithm">Encryption Algorithm</param>
    ''' <param name="Priority">Message Priority</param>
    ''' <remarks></remarks>
    Private Shared Sub WriteMessageToQueue(ByVal QueueLocation As String, ByVal MessageBody As Object, ByVal Formatter As System.Messaging.IMessageFormatter, ByVal EncryptionAlgorithm As EncryptionAlgorithm, ByVal Priority As MessagePriority)
      Dim m As Message

      Try
        'Ensure queue location is valid
        If Not MessageQueue.Exists(QueueLocation) Then
          'Invalid queue location
          Throw New InvalidQueueLocationException()
        End If
      Catch ae As ArgumentException
        'Invalid queue location
        Throw New InvalidQueueLocationException()
      End Try

      Dim Queue As New MessageQueue(QueueLocation)
      Try
        Queue.Formatter = Formatter

        ' create a new message and initialize its properties
        m = New Message
        m.Formatter = Formatter
        m.Priority = Priority
        If EncryptionAlgorithm <> Messaging.EncryptionAlgorithm.None Then
          m.EncryptionAlgorithm = EncryptionAlgorithm
          m.UseEncryption = True
        End If

        ' set the body
        m.Body = MessageBody

        ' Send the Message to the Queue 
        Queue.Send(m)

      Finally
        Queue.Dispose()
      End Try
    End Sub

    ''' <summary>
    ''' Write a Message to the specified queue
    ''' </summary>
    ''' <param name="QueueLocation">Queue to write to</param>
    ''' <param name="MessageBody">Message Body</param>
    ''' <param name="Formatter">Message Formatter</param>
    ''' <param name="EncryptionAlgorithm">Encryption Algorithm</param>
    ''' <param name="Transaction">Transaction to run with</param>
    ''' <remarks></remarks>
    Private Shared Sub WriteMessageToQueue(ByVal QueueLocation As String, ByVal MessageBody As Object, ByVal Formatter As System.Messaging.IMessageFormatter, ByVal EncryptionAlgorithm As EncryptionAlgorithm, ByVal Transaction As MessageQueueTransaction)
      Dim m As Message

      Try
        'Ensure queue location is valid
        If Not MessageQueue.Exists(QueueLocation) Then
          'Invalid queue location
          Throw New InvalidQueueLocationException()
        End If
      Catch ae As ArgumentException
        'Invalid queue location
        Throw New InvalidQueueLocationException()
      End Try

      'Check to ensure the queue location is a transactional queue
      Dim Queue As New MessageQueue(QueueLocation)
      Try
        If Not Queue.Transactional Then
          'Error - not a transactional queue
          Throw New NonTransactionalQueueException()
        End If

        Queue.Formatter = Formatter

        ' create a new message and initialize its properties
        m = New Message
        m.Formatter = Formatter
        If EncryptionAlgorithm <> Messaging.EncryptionAlgorithm.None Then
          m.EncryptionAlgorithm = EncryptionAlgorithm
          m.UseEncryption = True
        End If

        ' set the body
        m.Body = MessageBody

        ' Send the Message to the Queue 
        Queue.Send(m, Transaction)

      Finally
        Queue.Dispose()
      End Try
    End Sub

#End Region

  End Class

End Namespace
