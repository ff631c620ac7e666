Imports System.IO
Imports System.Xml.Serialization
Imports LaneSimulation.Support

Namespace LaneSimulationModel.Maths
	''' <summary>
	''' Mersenne Twister random number generator class.
	''' </summary>
	Public Class MTRandom
		''' <summary>
		''' The class storing the state of the random
		''' number generator. Allows it to be serialised.
		''' </summary>
		<Serializable()>
		Public Class MTState
			' mti==N+1 means mt[N] is not initialized.
			Public mti As Integer

			'the array for the state vector
			Public mt(N - 1) As UInteger

			''' <summary>
			''' mti = N+1 marks an unseeded state, and NextUInt then seeds with DEFAULT_SEED on
			''' first use.
			''' </summary>
			Public Sub New()
				mti = N_PLUS_1
			End Sub
		End Class

		Private state As New MTState

		''' <summary>
		''' Kept between calls, so ReseedFromSystem(False) draws successive seeds from one Random
		''' rather than a fresh one.
		''' </summary>
		Private seedSource As Random = Nothing

#Region "As per original source"
#Region "Array for the state vector"
		' Period parameters
		Private Const N As Integer = 624
		Private Const M As Integer = 397
		' constant vector a
		Private Const MATRIX_A As UInteger = &H9908B0DFUI
		' most significant w-r bits
		Private Const UPPER_MASK As UInteger = &H80000000UI
		' least significant r bits
		Private Const LOWER_MASK As UInteger = &H7FFFFFFFUI
		''' <summary>
		''' Negative offset used by the second loop. kk = 227 reads mt(0).
		''' </summary>
		Private Const M_MINUS_N As Integer = -227
		Private Const N_MINUS_1 As Integer = 623
		Private Const M_MINUS_1 As Integer = 396
		Private Const N_PLUS_1 As Integer = 625
		Private Const N_MINUS_2 As Integer = 622
		Private Const N_MINUS_M_MINUS_1 As Integer = 226
#End Region

		'mag01[x] = x * MATRIX_A  for x=0,1
		Private mag01 As UInteger() = New UInteger(2) {}

		Private Const TWO_POW_8 As Integer = 256
		Private Const TWO_POW_16 As Integer = 65536
		Private Const TWO_POW_24 As Integer = 16777216
		Private Const TWO_POW_31 As Double = 2147483648.0
		Private Const TWO_POW_32 As Double = 4294967296.0
		Private Const TWO_POW_32_MINUS_1 As Double = 4294967295.0
		Private Const DEFAULT_SEED As UInteger = 5489UI
		Private Const NORMALISE_UINT_CLOSED As Double = 2.3283064370807974E-10
		Private Const NORMALISE_UINT_HALF_OPEN As Double = 2.3283064365386963E-10
		Private Const NORMALISE_UINT_OPEN As Double = 2.3283064365386963E-10
		Private Const NORMALISE_53_BITS As Double = 1.1102230246251565E-16
		Private Const HALF_EPSILON As Double = 5.0E-13
		Private Const EPSILON As Double = 1.0E-12
		Private Const ONE_MINUS_EPSILON As Double = 0.999999999999
		Private Const NORMALISE_UINT_SCALED As Double = 2.3283064370784694E-10
		Private Const NORMALISE_UINT_OFFSET As Double = 2.3283064370784694E-10
		Private Const NORMALISE_UINT_LOWER_OFFSET As Double = 2.3283064370784694E-10
		Private Const NORMALISE_SINT As Double = 4.656612874161595E-10
		Private Const NORMALISE_SINT_OFFSET As Double = 4.656612874156939E-10

		''' <summary>
		''' Constructors.
		''' </summary>
		Public Sub New()
			InitializeState(DEFAULT_SEED)
		End Sub

		Public Sub New(ByVal seed As UInteger)
			InitializeState(seed)
		End Sub

		Public Sub New(ByRef array() As UInteger)
			InitializeByArray(array)
		End Sub

		''' <summary>
		''' The Boolean's value is never read. It only selects system seeding.
		''' </summary>
		Public Sub New(ByVal dummy As Boolean)
			Call ReseedFromSystem(True)
		End Sub

		Public Sub New(ByVal fileName As String)
			mag01(0) = 0
			mag01(1) = MATRIX_A
			Call LoadState(fileName)
		End Sub

		''' <summary>
		''' Use a number from the system random number generator as a seed.
		''' </summary>
		''' <param name="specify"></param>
		''' <remarks></remarks>
		Public Sub ReseedFromSystem(ByVal specify As Boolean)
			If seedSource Is Nothing Or specify Then
				seedSource = New Random()
			End If

			' Random.Next excludes its upper bound. Subtracting Integer.MinValue in Long shifts
			' the draw to 0..2^32-2, for example MinValue to 0 and 0 to 2147483648.
			InitializeState(CUInt(seedSource.Next(Integer.MinValue, Integer.MaxValue) - CLng(Integer.MinValue)))
		End Sub

		''' <summary>
		''' Save the state of the generator to a file.
		''' </summary>
		''' <param name="fileName"></param>
		''' <remarks></remarks>
		Public Sub SaveState(ByVal fileName As String)
			Try
				'Serialise class and save to a file
				Dim serialzer = New XmlSerializer(GetType(MTState))
				Dim myStream = New FileStream(fileName, FileMode.Create, FileAccess.Write)
				serialzer.Serialize(myStream, state)
				myStream.Close()
			Catch ex As Exception
				' Only the message is kept. The recorded stack is taken where this handler runs.
				Throw New SaveStateException(ex.Message, Environment.StackTrace)
			End Try
		End Sub

		''' <summary>
		''' Load the state of the generator from a file.
		''' </summary>
		''' <param name="fileName"></param>
		''' <remarks></remarks>
		Public Sub LoadState(ByVal fileName As String)
			Try
				'Read the serialised state from a file
				Dim serialzer = New XmlSerializer(GetType(MTState))
				Using myStream = New FileStream(fileName, FileMode.Open, FileAccess.Read)
					' Replaces the whole state, mti included, so generation resumes at the saved
					' position.
					state = CType(serialzer.Deserialize(myStream), MTState)
					myStream.Close()
				End Using
			Catch ex As Exception

				Throw New LoadStateException(ex.Message, Environment.StackTrace)
			End Try
		End Sub

		''' <summary>
		''' initializes mt[N] with a seed
		''' </summary>
		''' <param name="seed"></param>
		''' <remarks></remarks>
		Public Sub InitializeState(ByVal seed As UInteger)
			state.mt(0) = seed And &HFFFFFFFFUI

			state.mti = 1

			Do
				Dim s As UInteger = state.mt(state.mti - 1)
				' The work is done in 64 bits and masked back to 32 because VB checks integer
				' overflow, and a UInteger product here would throw.
				state.mt(state.mti) = CUInt((1812433253UL * (s Xor (s >> 30)) + CULng(state.mti)) And &HFFFFFFFFUL)
				'See Knuth TAOCP Vol2. 3rd Ed. P.106 For multiplier.
				'In the previous versions, MSBs of the seed affect
				'only MSBs of the array mt[].
				state.mti += 1
			Loop While state.mti <= N_MINUS_1

			mag01(0) = 0
			mag01(1) = MATRIX_A
		End Sub

		''' <summary>
		''' initialize by an array with array-length
		''' </summary>
		''' <param name="initKey"></param>
		''' <remarks>initKey is the array for initializing keys,
		''' keyLength is its length</remarks>
		Public Sub InitializeByArray(ByRef initKey() As UInteger)
			Dim i, j, k As Integer
			Dim keyLength As Integer = initKey.GetUpperBound(0) + 1
			InitializeState(19650218UI)
			i = 1 : j = 0
			' Runs max(N, keyLength) steps so every key word is used at least once. The key needs
			' at least one element, because initKey(0) is read on the first step.
			k = CInt(IIf(N > keyLength, N, keyLength))
			Dim s As UInteger
			For k = k To 1 Step -1
				s = state.mt(i - 1)
				'non linear
				state.mt(i) = CUInt(((state.mt(i) Xor ((s Xor (s >> 30)) * 1664525UL)) + initKey(j) + CULng(j)) And &HFFFFFFFFUL)
				i += 1
				j += 1
				' Wraps round the ring. The last word is copied into mt(0) and mixing continues
				' from index 1.
				If (i >= N) Then
					state.mt(0) = state.mt(N_MINUS_1)
					i = 1
				End If
				If (j >= keyLength) Then
					j = 0
				End If
			Next
			For k = N_MINUS_1 To 1 Step -1
				s = state.mt(i - 1)
				'non linear
				state.mt(i) = CUInt(((state.mt(i) Xor ((s Xor (s >> 30)) * 1566083941UL)) - CULng(i)) And &HFFFFFFFFUL)
				i += 1
				If (i >= N) Then
					state.mt(0) = state.mt(N_MINUS_1)
					i = 1
				End If
			Next
			' MSB is 1; assuring non-zero initial array
			state.mt(0) = UPPER_MASK
		End Sub

		''' <summary>
		''' generates a random signed number on [-0x80000000,0x7fffffff]-interval
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function NextInt() As Integer
			Dim y As Long

			y = NextUInt()

			' Upper half of the unsigned range maps to negatives, so 4294967295 becomes -1.
			If y > 2147483647L Then
				' minus (INTMAX - INTMIN + 1)
				y = y - 4294967296L
			End If

			Return CInt(y)
		End Function

		''' <summary>
		''' generates a random number on [0,0xffffffff]-interval
		''' </summary>
		Public Function NextUInt() As UInteger
			Dim y As UInteger

			' mti reaching N means the current block of N words is used up.
			If state.mti >= N Then
				' generate N words at one time
				If state.mti = N_PLUS_1 Then
					'if InitializeState has not been called,
					'a default initial seed is used
					InitializeState(DEFAULT_SEED)
				End If

				Dim kk As Integer
				' The update is split so indices stay in 0..N-1. kk 0..226 reads kk+397 (at most
				' 623), kk 227..622 reads kk-227, and the last word wraps to mt(0).
				For kk = 0 To N_MINUS_M_MINUS_1
					y = (state.mt(kk) And UPPER_MASK) Or (state.mt(kk + 1) And LOWER_MASK)
					state.mt(kk) = state.mt(kk + M) Xor (y >> 1) Xor mag01(CInt(y And &H1UI))
				Next

				For kk = kk To N_MINUS_2
					y = (state.mt(kk) And UPPER_MASK) Or (state.mt(kk + 1) And LOWER_MASK)
					state.mt(kk) = state.mt(kk + M_MINUS_N) Xor (y >> 1) Xor mag01(CInt(y And &H1UI))
				Next

				y = (state.mt(N_MINUS_1) And UPPER_MASK) Or (state.mt(0) And LOWER_MASK)
				state.mt(N_MINUS_1) = state.mt(M_MINUS_1) Xor (y >> 1) Xor mag01(CInt(y And &H1UI))

				state.mti = 0
			End If

			y = state.mt(state.mti)
			state.mti += 1

			'Tempering
			y = y Xor (y >> 11)
			y = y Xor ((y << 7) And &H9D2C5680UI)
			y = y Xor ((y << 15) And &HEFC60000UI)

			Return y Xor (y >> 18)
		End Function

		''' <summary>
		''' generates a random number on [0,0x7fffffff]-interval
		''' </summary>
		Public Function NextInt31() As Integer
			' Drops the lowest bit, so the top value is 2^31 - 1.
			Return CInt(NextUInt() >> 1)
		End Function

		''' <summary>
		'''generates a random number on [0,1]-real-interval
		''' </summary>
		Public Function NextDoubleClosed() As Double
			Return NextUInt() * NORMALISE_UINT_CLOSED
		End Function

		''' <summary>
		''' generates a random number on [0,1)-real-interval
		''' </summary>
		Public Function NextDoubleHalfOpen() As Double
			Return NextUInt() * NORMALISE_UINT_HALF_OPEN
		End Function

		''' <summary>
		'''generates a random number on (0,1)-real-interval
		''' </summary>
		Public Function NextDoubleOpen() As Double
			' Adding 0.5 keeps the result strictly between 0 and 1, which lets callers take Log
			' safely.
			Return (NextUInt() + 0.5) * NORMALISE_UINT_OPEN
		End Function
#End Region

		''' <summary>
		'''generates a random number on [0,1) with 53-bit resolution
		''' </summary>
		Public Function NextDoubleRes53() As Double
			' >> 5 keeps 27 bits and >> 6 keeps 26, together giving 53 bits, the width of a Double
			' mantissa.
			Return NORMALISE_53_BITS * ((NextUInt() >> 5) * 67108864.0 + (NextUInt() >> 6))
		End Function

		''' <summary>
		'''generates a random number on [0,0.999999999999] with 32 bits of resolution
		''' </summary>
		Public Function NextDoubleScaled() As Double
			Return NextUInt() * NORMALISE_UINT_SCALED
		End Function

		''' <summary>
		'''generates a random number on [1e-12,1) with 32 bits of resolution
		''' </summary>
		Public Function NextDoubleWithOffset() As Double
			Return EPSILON + NextUInt() * NORMALISE_UINT_OFFSET
		End Function

		''' <summary>
		'''generates a random number on [5e-13,1-5e-13] with 32 bits of resolution
		''' </summary>
		Public Function NextDoubleWithLowerOffset() As Double
			Return HALF_EPSILON + NextUInt() * NORMALISE_UINT_LOWER_OFFSET
		End Function

		''' <summary>
		'''generates a random number on [-1,1] with 32 bits of resolution
		''' </summary>
		Public Function NextDoubleSigned() As Double
			Return NextUInt() * NORMALISE_SINT - 1.0
		End Function

		''' <summary>
		'''generates a random number on (-1,1) with 32 bits of resolution
		''' </summary>
		Public Function NextDoubleSignedOffset() As Double
			Return EPSILON + (NextUInt() * NORMALISE_SINT_OFFSET - 1.0)
		End Function

		''' <summary>
		'''generates a random number on [0, upperBound]-interval
		''' </summary>
		Public Function NextUIntBelow(ByVal upperBound As UInteger) As UInteger
			' Smears the top set bit downward, so 10 (1010b) gives mask 15. Draws above upperBound
			' are rejected, leaving 0..10 equally likely with fewer than half of draws rejected.
			Dim mask As UInteger = upperBound
			mask = mask Or (mask >> 1)
			mask = mask Or (mask >> 2)
			mask = mask Or (mask >> 4)
			mask = mask Or (mask >> 8)
			mask = mask Or (mask >> 16)

			Dim num As UInteger

			Do
				num = NextUInt() And mask
			Loop While num > upperBound

			Return num
		End Function

		''' <summary>
		'''generates a random number on [lowerBound, upperBound]-interval
		''' </summary>
		Public Function NextUIntInRange(ByVal lowerBound As UInteger, ByVal upperBound As UInteger) As UInteger
			' Requires lowerBound <= upperBound, since otherwise the UInteger subtraction throws
			' OverflowException.
			Return lowerBound + NextUIntBelow(upperBound - lowerBound)
		End Function

		''' <summary>
		'''generates a random number on [0,0xffffffffffffffff]-interval
		''' </summary>
		Public Function NextULong() As ULong
			' VB evaluates operands left to right, so the first draw becomes the low word and the
			' second the high word.
			Return NextUInt() Or (CULng(NextUInt()) << 32)
		End Function
	End Class
End Namespace
