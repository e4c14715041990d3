<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
Friend Class Registrator
    Private m_DecodeKey As String
    Private m_EncodeKey As String
    Public Property DecodeKey() As String
        Get
            Return m_DecodeKey
        End Get
        Set(ByVal Value As String)
            m_DecodeKey = Value
        End Set
    End Property
    Public Property EncodeKey() As String
        Get
            Return m_EncodeKey
        End Get
        Set(ByVal Value As String)
            m_EncodeKey = Value
        End Set
    End Property

    Public Sub New()

    End Sub

    Public Sub New(ByVal Decode As String)
        m_DecodeKey = Decode
    End Sub

    Public Sub New(ByVal Decode As String, ByVal Encode As String)
        m_DecodeKey = Decode
        m_EncodeKey = Encode
    End Sub

 Private Function StringToArray(ByVal Text As String) As Byte()
  Dim I As Integer
  Dim Temp as Byte() 
  '============================================================
  ReDim Temp(Text.Length-1) 
  For I = 0 To Text.Length -1
   Temp(I) = Asc(Text.Chars(I))
  Next I
  Return Temp
 End Function
 Public Function Verify (ByVal Text As String, ByVal Signature As String) As Boolean
  Dim DecodedSign(), BinarySign() As Byte 
  Dim DecrRSA as System.Security.Cryptography.RSACryptoServiceProvider
  Dim SHA1Hasher as System.Security.Cryptography.SHA1CryptoServiceProvider
  '============================================================
  Try
   'Create a new RSA Object used for decoding data
   DecrRSA = New System.Security.Cryptography.RSACryptoServiceProvider
   'Load the DecodeKey
   DecrRSA.FromXmlString(m_DecodeKey)

   'Create a new SHA1 Hasher
   SHA1Hasher = New System.Security.Cryptography.SHA1CryptoServiceProvider

   'Create a binary signature from our string
   BinarySign = StringToArray(Text)

   'Convert the signature from Base64 to its original binary form.
   DecodedSign = Convert.FromBase64String(Signature)

   Return DecrRSA.VerifyData (BinarySign, SHA1Hasher, DecodedSign)
  Catch ex as Exception
   Return False
  End Try
 End Function


 Public Function ComputeSignature(ByVal Text As String, ByRef Signature As String) As String
  Dim EncodedSign(), BinarySign() As Byte 
  Dim EncrRSA as System.Security.Cryptography.RSACryptoServiceProvider
  Dim SHA1Hasher as System.Security.Cryptography.SHA1CryptoServiceProvider
  '============================================================
  Try
   'Create a new RSA Object used for signing data
   EncrRSA = New System.Security.Cryptography.RSACryptoServiceProvider
   'Load the Private Key
   EncrRSA.FromXmlString(m_EncodeKey)

   'Create a new SHA1 Hasher
   SHA1Hasher = New System.Security.Cryptography.SHA1CryptoServiceProvider

   'Create a binary signature from our string
   BinarySign = StringToArray(Text)

   'Sign the arranged string
   EncodedSign = EncrRSA.SignData(BinarySign,SHA1Hasher)

   'Finally, Convert the signature from a binary array to a Base64 string
   Return Convert.ToBase64String(EncodedSign)
  Catch
   Return Cstr(False)
  End Try
 End Function 
End Class

<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
Friend Class LRegistrator
   Public Function LS(ByVal Val As Long, ByVal Sh As Integer) As Long
      Return Val * CLng(2 ^ Sh)
   End Function

   Public Function RS(ByVal Val As Long, ByVal Sh As Integer) As Long
      'IMPORTANT: Needs to emulate a logical shift on an UNSIGNED LONG
      Return Val \ CLng(2 ^ Sh)
   End Function

   Public Function Verify(ByVal User As String, ByVal Password As String) As Boolean
      Dim tArr() As Integer
      Dim I As Integer
      Dim KSegB As Long
      Dim KSegA As Integer
      Dim ASeg As Integer
      Dim BSeg As Integer
      Dim CSeg As Integer
      Dim BinExp As Long
      Dim BinExpBits() As Boolean
      Dim Xbit() As Long
      Dim Power As Long

      Try
         KSegB = 1

         'Obtain the user upercase text
         Dim SUser As String = User.ToUpper()

         'Insert 'A' to the Right until we have 12 characters
         Do While SUser.Length < 12
            SUser &= "A"
         Loop

         'The algorithm used to get KSegB value
         For I = 0 To SUser.Length - 1
            Dim tChar As Integer = Asc(SUser.Chars(I))
            KSegB = (KSegB * (tChar Mod 256))
            If KSegB > 407553547 Then
               KSegB = KSegB Mod 407553547
            End If
         Next I

         'The algorithm used to get KSegA value
         ReDim tArr(Password.Length - 1)

         For I = 0 To tArr.Length - 1
            tArr(I) = Asc(Password.Chars(I))
         Next I

         KSegA = CInt(KSegB)
         ASeg = 0
         BSeg = 0

         BinExp = 0
         If Password.Length = 12 Then   'Strictly "== 12"
            For I = 11 To 0 Step -1
               If tArr(I) > 57 Then 'If > "9"
                  tArr(I) = tArr(I) - 7
               End If
               BinExp = LS(BinExp, 5)
               BinExp = BinExp + ((tArr(I) - 48) And 31)
            Next

            ASeg = CInt(RS(BinExp, 30))

            BSeg = CInt(BinExp - LS(ASeg, 30))
         End If

         'Optimize the ^ operator
         CSeg = 0
         Power = 31649
         Do While Power > 0
            Power \= 2
            CSeg = CSeg + 1
         Loop


         ReDim BinExpBits(CSeg - 1)
         ReDim Xbit(CSeg - 1)

         'Unpack 31649 into its binary equal
         I = 0
         Power = 31649
         Do While I < CSeg
            If (Power Mod 2) = 1 Then
               BinExpBits(I) = True
            Else
               BinExpBits(I) = False
            End If
            I += 1
            Power \= 2
         Loop

         'Power tables
         Xbit(0) = ASeg Mod 407553547
         For I = 1 To CSeg - 1
            Xbit(I) = Xbit(I - 1) * Xbit(I - 1) Mod 407553547
         Next

         'Select from those the ones that need to be multiplied
         BinExp = 0
         For I = 0 To CSeg - 1
            If BinExpBits(I) = True Then
               If BinExp = 0 Then
                  BinExp = 1
               End If
               BinExp = (BinExp * Xbit(I)) Mod 407553547
            End If
         Next

         'Moved from High Part into Low Part
         ASeg = CInt(BinExp)

         'Unpack 31649 into its binary equal
         I = 0
         Power = 31649
         Do While I < CSeg
            If (Power Mod 2) = 1 Then
               BinExpBits(I) = True
            Else
               BinExpBits(I) = False
            End If
            I += 1
            Power \= 2
         Loop

         'Power tables
         Xbit(0) = BSeg Mod 407553547
         For I = 1 To CSeg - 1
            Xbit(I) = Xbit(I - 1) * Xbit(I - 1) Mod 407553547
         Next

         'Select from those the ones that need to be multiplied
         BinExp = 0
         For I = 0 To CSeg - 1
            If BinExpBits(I) Then
               If BinExp = 0 Then
                  BinExp = 1
               End If
               BinExp = (BinExp * Xbit(I)) Mod 407553547
            End If
         Next

         'Moved from High Part into Low Part
         BSeg = CInt(BinExp)

         'Compares the results and returns the final value
         If (ASeg <> KSegA) Or (BSeg <> (KSegA + 1)) Then
            Return False
         End If

         Return True
      Catch
         Return False
      End Try
   End Function ' Verify
End Class
