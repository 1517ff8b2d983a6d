/*
 * Encodes bytes as standard Base64 characters and decodes them back, working bit by bit through
 * strings of '0' and '1' characters. The encoders take bytes from a file or from the characters of
 * a string. They pad those bytes with zeros to a multiple of three and walk a bit offset six bits
 * at a time, turning one or two bytes per step into 8-character bit strings. Each 6-bit slice is
 * looked up in the codes table, and the last one or two results are then overwritten with '='. The
 * decoders map each character back to 6 bits, collect them in a pending string, and cut off a byte
 * whenever 8 are available, storing the bytes in fields that getDecodedBytes returns; decode also
 * writes them to the path given earlier to setDestFile4DecodedChars. Arrays built here are one
 * element longer than their counts, and the decoders rely on that trailing element when they look
 * for padding.
 */
using System;
using Microsoft.VisualBasic;
using System.IO;

namespace comBase64Encoding
{
    /// <summary>
    /// An instance keeps the alphabet and the result of its latest decode, so calls on one instance
    /// share that state.
    /// </summary>
    public class clsBase64Encode
    {
        /// <summary>
        /// Path last passed to base64encode.
        /// </summary>
        private string sFileToEncode;
        /// <summary>
        /// Output path for decode; while it is still empty, opening the writer throws and decode
        /// returns false.
        /// </summary>
        private string sDestFile4decodedChars;
        /// <summary>
        /// Bytes from the latest decodeChars or decode call; its length is one more than
        /// i_no_of_bytes_decoded, and it is null when no byte was produced.
        /// </summary>
        byte[] arr_decoded_chars_in_bytes;
        long i_no_of_bytes_decoded;
        /// <summary>
        /// Base64 alphabet indexed by 6-bit value; it has 65 slots, and the constructor fills only
        /// 0 to 63.
        /// </summary>
        char[] codes;
        /// <summary>
        /// Message of the last caught exception; nothing clears it on success, so it can still hold
        /// an older message.
        /// </summary>
        public string errDescription;

        /// <summary>
        /// Stores the output path that decode deletes and rewrites; call it before decode. It
        /// returns null in every case.
        /// </summary>
        public object setDestFile4DecodedChars(string sFile)
        {
            try
            {
                sDestFile4decodedChars = sFile;
            }
            catch (Exception ex)
            {
               
            }
            return null;
        } 

        /// <summary>
        /// Puts '1' or '0' at zero-based index i_bitPos by copying the string to a char array and
        /// rebuilding it; an index outside the string throws IndexOutOfRangeException, which
        /// reaches the caller's catch because there is none here.
        /// </summary>
        private void bit_manipulate(int i_bitPos,
     ref string sBitString,
      bool b_set_or_clear)
        {

            char[] tmpchar;
            tmpchar = sBitString.ToCharArray();
            if (b_set_or_clear == true)
                tmpchar[i_bitPos] = '1';
            else
            {
                tmpchar[i_bitPos] = '0';
            }
            sBitString = "";

            int _i;
            for (_i = 0; _i <= (tmpchar.Length - 1); _i++)
            {
                sBitString = sBitString + tmpchar[_i];
            }
        }
        private void clearBit(int i_bitPos, ref string sBitString)
        {
            bit_manipulate(i_bitPos, ref sBitString, false);
        }
        private void setBitOn(int i_bitPos, ref string sBitString)
        {
            bit_manipulate(i_bitPos, ref sBitString, true);
        }

        /// <summary>
        /// Writes the byte as eight '0'/'1' characters, most significant bit first, filling from
        /// index 7 leftwards with the remainders of repeated halving. Example, 5: index 7 gets 1, 6
        /// gets 0, the loop stops at quotient 1, and index 5 gets 1, giving 00000101. Returns false
        /// with errDescription set on an exception.
        /// </summary>
        private bool convertChar2BitStringOfSize8(byte pChar, ref string _8bitString)
        {
            try
            {

                int i_charCode;
                int i;

                i_charCode = pChar;

                i = 7;
                // Starting from all zeros leaves the positions left of the highest 1 bit as zero.
                _8bitString = "00000000";

                while (i_charCode / 2 > 0)
                {
                    if (i_charCode % 2 == 0)
                        clearBit(i, ref _8bitString);
                    else
                    {
                        setBitOn(i, ref _8bitString);
                    }
                    i_charCode = i_charCode / 2;
                    i = i - 1;
                }
                // The final quotient, 0 or 1, is the leading bit; for input 0 the loop never runs
                // and index 7 is cleared.
                if (i_charCode == 1)
                    setBitOn(i, ref _8bitString);
                else
                {
                    clearBit(i, ref _8bitString);
                }

                return true;
            }
            catch (Exception ex)
            {
                errDescription = ex.Message;
                return false;
            }

        }


        /// <summary>
        /// Called with k+1, where k is the zero-based bit offset of the next 6-bit group; it
        /// returns true when that value and value+6 fall in different bytes, and the caller then
        /// converts the following byte too. In each 3-byte group k is 0, 6, 12 and 18: k=0 gives
        /// false (1/8 equals 7/8), while k=18 gives true (19/8=2, 25/8=3) although bits 18 to 23
        /// lie in one byte. That extra byte is read but none of its bits are taken, which is why
        /// the byte arrays keep a spare zero slot at the end.
        /// </summary>
        private bool next_6bitString_span_2_bytes(long bit_index)
        {
            try
            {
                ///if the above quotient is not same within for consecutive indices,
                ///for the corresponding bit positions(b,b+1,b+7,b+8 are different bytes
                if (bit_index / 8 == (bit_index + 6) / 8)
                    return false;
                else
                    return true;
            }
            catch (Exception ex)
            {
                errDescription = ex.Message;
            }
            return false;
        }

        /// <summary>
        /// Returns the character at one-based position i_pos; a position outside the string yields
        /// an empty string and sets errDescription.
        /// </summary>
        private string peek_bit(int i_pos, string sString)
        {
            try
            {
                return sString.Substring(i_pos - 1, 1);

            }
            catch (Exception ex)
            {
                errDescription = ex.Message;
                return "";
            }

        }

        /// <summary>
        /// Reads the string from right to left, adding (character code - 48) times 2^(i-1), so
        /// '0'/'1' text gives its binary value: 010011 is 1+2+16 = 19. Any exception makes it
        /// return -1.
        /// </summary>
        private long convertBinary2Decimal(string BitString)
        {
            try
            {

                int val;
                int Result;
                int i;

                Result = 0;
                for (i = 1; i <= BitString.Length; i++)
                {
                    val = Strings.Asc(BitString.Substring(BitString.Length - i, 1)) - 48;

                    Result = checked((int)System.Math.Round(Result + val * System.Math.Pow(2, i - 1)));
                }

                return Result;
            }
            catch (Exception ex)
            {
                errDescription = ex.Message;
                return -1;
            }
        }
        private string pad_with_bits(string bit_string)
        {
            int i_bits_already_there = bit_string.Length;
            string str_encoded = "";
            for (int i = i_bits_already_there + 1; i <= 8; i++)
                str_encoded = str_encoded + "0" + bit_string;

            return str_encoded;
        }

        /// <summary>
        /// Turns 0 to 63 into six '0'/'1' characters, most significant first, filling from index 5
        /// leftwards by repeated halving. Example, 19: remainders 1,1,0,0,1 go to indexes
        /// 5,4,3,2,1, giving 010011. A value of 64 or more needs a seventh position, so the index
        /// goes below zero and the catch returns an empty string.
        /// </summary>
        private string convertDec26BitString(int xterDecVal)
        {
            try
            {
                string _6BitString="000000";

                int i=5;
                int quotient=xterDecVal/2;
                int remainder=xterDecVal%2;
                if (remainder==0)             
                    clearBit(i, ref _6BitString);
                 else
                    setBitOn(i, ref _6BitString);
                

                while (quotient > 0)
                {
                    xterDecVal = quotient;
                    quotient = xterDecVal / 2;
                    remainder = xterDecVal % 2;
                    i = i - 1;
                    if (remainder == 0)
                        clearBit(i, ref _6BitString);
                    else
                        setBitOn(i, ref _6BitString);
                  
                }
                 
                return _6BitString;

            }
            catch (Exception ex)
            {
                errDescription = ex.Message;
                return "";
            }
        }

     
        /// <summary>
        /// Linear search of the 64 filled alphabet slots; the matching index is the character's
        /// 6-bit value, and any other character, '=' included, gives -1.
        /// </summary>
        private int getDecEquiv(char xter)
        {
            try
            {

                int i;

                for (i = 1; i <= 64; i++)
                {
                    if (codes[i - 1] == xter)
                        return (i - 1);
                }
                return -1;
            }
            catch (Exception ex)
            {
                errDescription = ex.Message;
                return -1;
            }
           
        }

        /// <summary>
        /// A -1 from a failed binary conversion makes this index throw, and the calling encoder's
        /// catch returns false.
        /// </summary>
        private char encodeChar(int i_decimal_code)
        {
            return codes[i_decimal_code];

        }

        /// <summary>
        /// Reads the whole file, pads it to a multiple of three bytes and emits one alphabet
        /// character per 6 bits into aChar_encoding, with i_nos_of_chars_in_encoding set to the
        /// count. aChar_encoding ends one element longer than the count, and the decoders expect
        /// that extra element. Example: a one-byte file holding 0x4D becomes 4D 00 00 plus the
        /// spare slot; the bit walk gives T, Q, A and A, and the last two become '=' for TQ==.
        /// </summary>
        public bool base64encode(string sfile, ref char[] aChar_encoding, ref long i_nos_of_chars_in_encoding)
        {
            sFileToEncode = sfile;

            byte[] arrRead = null;

            try
            {

                // A missing or unreadable file throws here, and the outer catch returns false.
                BinaryReader binReader = new BinaryReader(
                    System.IO.File.OpenRead(sfile));
                byte by;
                long i_nos_of_bytes_read = 0;

                int extra_pad_size = 0;

                try
                {
                    // Bytes are read one by one until ReadByte throws EndOfStreamException;
                    // resizing to count+1 each time always leaves one zero byte after the data.
                    while (true)
                    {
                        by = binReader.ReadByte();
                        i_nos_of_bytes_read = i_nos_of_bytes_read + 1;
                        //simple procedure used to redimension arrays
                        //contents within the array can be modified
                        //in this case appending a new byte
                        Array.Resize<byte>(ref arrRead, (int)i_nos_of_bytes_read + 1);

                        arrRead[i_nos_of_bytes_read - 1] = by;
                    }

                }
                catch (System.IO.EndOfStreamException ecx)
                {
                    // Only the end of the stream is handled here; other read errors go to the
                    // outer catch.
                    binReader.Close();

                }
                finally
                {
                    binReader = null;
                }

                //because we first divide by 3, without fractions
                //the remainder will be 0,1, or 2
                switch (i_nos_of_bytes_read % 3)
                {
                    case 0:

                        break;
                    case 1:
                        // One leftover byte: two zero bytes are appended, and two output
                        // characters become '=' afterwards.
                        extra_pad_size = 2;
                        //add the following pad bytes, so as to round totally to 3 bytes
                        i_nos_of_bytes_read = i_nos_of_bytes_read + 1;
                        Array.Resize<byte>(ref arrRead, (int)i_nos_of_bytes_read + 1);
                        arrRead[i_nos_of_bytes_read - 1] = 0;

                        i_nos_of_bytes_read = i_nos_of_bytes_read + 1;
                        Array.Resize<byte>(ref arrRead, (int)i_nos_of_bytes_read + 1);
                        arrRead[i_nos_of_bytes_read - 1] = 0;
                        
                        break;

                    case 2:
                        //add the following pad bytes, so as to round totally to 3 bytes
                        i_nos_of_bytes_read = i_nos_of_bytes_read + 1;
                        Array.Resize<byte>(ref arrRead, (int)i_nos_of_bytes_read + 1);
                        arrRead[i_nos_of_bytes_read - 1] = 0;

                        // Two leftover bytes: one zero byte is appended, and one character becomes
                        // '='.
                        extra_pad_size = 1;
                        
                        break;
                }



                int k = 0;
                // k is the zero-based bit offset of the next group, and upper_bound leaves out the
                // spare slot, so padded length × 8 / 6 characters are produced. An empty file
                // leaves arrRead null, so reading Length throws and the method returns false.
                int upper_bound = (arrRead.Length - 1) * 8;

                string b8bitString = "";
                string next_b8bitString = "";
                i_nos_of_chars_in_encoding = 0;
                do
                {
                    /// convert the current byte in arrRead to 8bitString
                    convertChar2BitStringOfSize8(arrRead[(k + 1) / (8)], ref b8bitString);

                    /// convert a new string of 8 bits from subsequent byte of arrRead, 
                    /// if only <=6 bits remain
                    if (next_6bitString_span_2_bytes(k + 1))
                        convertChar2BitStringOfSize8(arrRead[(k + 1 + 6) / (8)], ref next_b8bitString);

                    /// combine two strings into one 16 bit string
                    string toEncode_16bitString = b8bitString + next_b8bitString;
                    // Clearing both strings leaves the combined string at 8 characters when only
                    // one byte is converted for the next group.
                    b8bitString = "";
                    next_b8bitString = "";

                    ///draw 6 bits from the 16 bit string as span for 1st position from encoding
                    string toEncode_6bits = "";
                    // The value is the one-based bit number where the current byte starts, so k
                    // minus (that value minus 1) is the offset inside the 16-character string. For
                    // k=12: (13/8)*8+1 = 9, and characters 5 to 10 are taken, the last four of the
                    // current byte and the first two of the next.
                    int _posInCurrentByte = (k + 1) / 8 * 8 + 1;
                    //posInCurrentByte is like  8th position, {8+8}, {8+8+8} of the 16 bit string 
                    //corresponding to bit positions 8 (8th to 15th),{16 to 23}, {24 to 31}
                    //of the array
                    int i_thismany_bits = 0;
                    // The group start is kept because k advances inside the loop.
                    int k_at_start = k;
                    for (i_thismany_bits = 1; i_thismany_bits <= 6; i_thismany_bits++)
                    {
                        toEncode_6bits = toEncode_6bits +
                            peek_bit((k_at_start - (_posInCurrentByte - 1)) + i_thismany_bits,/*bit position scaled down*/
                                                                                      /* for 16 bit string */
                                                     toEncode_16bitString);
                        k = k + 1; //increment the actual bit position, in bytes array toencode
                    }
                    i_nos_of_chars_in_encoding = i_nos_of_chars_in_encoding + 1;
                    // Resizing to count+1 keeps a '\0' element after the last character.
                    Array.Resize<char>(ref aChar_encoding, (int)i_nos_of_chars_in_encoding + 1);
                    // The six collected characters give a value from 0 to 63, used as the alphabet
                    // index.
                    aChar_encoding[i_nos_of_chars_in_encoding - 1] =
                        encodeChar((int)convertBinary2Decimal(toEncode_6bits));
                   
                } while (k < upper_bound);

                // The characters replaced by '=' were built only from the added zero bytes: one
                // leftover byte fills 12 bits over two characters, and two leftover bytes fill 18
                // bits over three.
                switch (extra_pad_size)
                {
                    case 1:
                        aChar_encoding[i_nos_of_chars_in_encoding - 1] = '=';
                        break;
                    case 2:
                        aChar_encoding[i_nos_of_chars_in_encoding - 1] = '=';
                        aChar_encoding[i_nos_of_chars_in_encoding - 2] = '=';
                        break;
                }


                return true;

            }
            catch (Exception extUnexpected)
            {
                errDescription = extUnexpected.Message;

                return false;
            }


        }

                     
        /// <summary>
        /// Same encoding as base64encode, but the input bytes are the characters of sfile itself,
        /// each turned into a byte by Strings.Asc; no file is opened. A character whose Strings.Asc
        /// code is above 255 makes the checked cast throw, and an empty string leaves arrReadBytes
        /// null; both end in a false return.
        /// </summary>
        public bool base64encode2(string sfile, ref char[] aChar_encoding, ref long i_nos_of_chars_in_encoding)
        {
         

            char[] arrRead=null;

            byte[] arrReadBytes = null;

            try
            {

           
                long i_nos_of_bytes_read = 0;
               

                int extra_pad_size = 0;

                arrRead = sfile.ToCharArray();
                int _i;
                // One byte per character, again with a spare zero slot after the last byte.
                for ( _i = 1; _i <= arrRead.Length; _i++)
                {                      
                    
                    //simple procedure used to redimension arrays
                    //contents within the array can be modified
                    //in this case appending a new byte
                    Array.Resize<byte>(ref arrReadBytes, _i + 1);

                    arrReadBytes[_i-1] = checked((byte) Strings.Asc(arrRead[_i-1]));
                    i_nos_of_bytes_read = i_nos_of_bytes_read + 1;
                }
               

                //because we first divide by 3, without fractions
                //the remainder will be 0,1, or 2
                switch (i_nos_of_bytes_read % 3)
                {
                    case 0:

                        break;
                    case 1:
                        extra_pad_size = 2;
                        //add the following pad bytes, so as to round totally to 3 bytes
                        i_nos_of_bytes_read = i_nos_of_bytes_read + 1;
                        Array.Resize<byte>(ref arrReadBytes, (int)i_nos_of_bytes_read + 1);
                        arrReadBytes[i_nos_of_bytes_read - 1] = 0;

                        i_nos_of_bytes_read = i_nos_of_bytes_read + 1;
                        Array.Resize<byte>(ref arrReadBytes, (int)i_nos_of_bytes_read + 1);
                        arrReadBytes[i_nos_of_bytes_read - 1] = 0;

                        break;

                    case 2:
                        //add the following pad bytes, so as to round totally to 3 bytes
                        i_nos_of_bytes_read = i_nos_of_bytes_read + 1;
                        Array.Resize<byte>(ref arrReadBytes, (int)i_nos_of_bytes_read + 1);
                        arrReadBytes[i_nos_of_bytes_read - 1] = 0;

                        extra_pad_size = 1;

                        break;
                }



                int k = 0;
                // Same bit walk as base64encode, so the same spare slot must be present for the
                // k=18 read.
                int upper_bound = (arrReadBytes.Length - 1) * 8;

                string b8bitString = "";
                string next_b8bitString = "";
                i_nos_of_chars_in_encoding = 0;
                do
                {
                    /// convert the current byte in arrRead to 8bitString
                    convertChar2BitStringOfSize8(arrReadBytes[(k + 1) / (8)], ref b8bitString);

                    /// convert a new string of 8 bits from subsequent byte of arrRead, 
                    /// if only <=6 bits remain
                    if (next_6bitString_span_2_bytes(k + 1))
                        convertChar2BitStringOfSize8(arrReadBytes[(k + 1 + 6) / (8)], ref next_b8bitString);

                    /// combine two strings into one 16 bit string
                    string toEncode_16bitString = b8bitString + next_b8bitString;
                    b8bitString = "";
                    next_b8bitString = "";

                    ///draw 6 bits from the 16 bit string as span for 1st position from encoding
                    string toEncode_6bits = "";
                    int _posInCurrentByte = (k + 1) / 8 * 8 + 1;
                    //posInCurrentByte is like  8th position, {8+8}, {8+8+8} of the 16 bit string 
                    //corresponding to bit positions 8 (8th to 15th),{16 to 23}, {24 to 31}
                    //of the array
                    int i_thismany_bits = 0;
                    int k_at_start = k;
                    for (i_thismany_bits = 1; i_thismany_bits <= 6; i_thismany_bits++)
                    {
                        toEncode_6bits = toEncode_6bits +
                            peek_bit((k_at_start - (_posInCurrentByte - 1)) + i_thismany_bits,/*bit position scaled down*/
                                                                                      /* for 16 bit string */
                                                     toEncode_16bitString);
                        k = k + 1; //increment the actual bit position, in bytes array toencode
                    }
                    i_nos_of_chars_in_encoding = i_nos_of_chars_in_encoding + 1;
                    Array.Resize<char>(ref aChar_encoding, (int)i_nos_of_chars_in_encoding + 1);
                    aChar_encoding[i_nos_of_chars_in_encoding - 1] =
                        encodeChar((int)convertBinary2Decimal(toEncode_6bits));

                } while (k < upper_bound);

                // Same '=' replacement as base64encode.
                switch (extra_pad_size)
                {
                    case 1:
                        aChar_encoding[i_nos_of_chars_in_encoding - 1] = '=';
                        break;
                    case 2:
                        aChar_encoding[i_nos_of_chars_in_encoding - 1] = '=';
                        aChar_encoding[i_nos_of_chars_in_encoding - 2] = '=';
                        break;
                }


                return true;

            }
            catch (Exception extUnexpected)
            {
                errDescription = extUnexpected.Message;

                return false;
            }


        }

        /// <summary>
        /// Decodes into arr_decoded_chars_in_bytes and aDecodedChars without writing a file.
        /// aEncodedChars must have the layout the encoders return, with one extra trailing element:
        /// that element is never decoded, and padding is looked for just before it. The 2 or 4 bits
        /// left over after the last full byte are dropped. On failure the message is shown in a
        /// modal message box, stored in errDescription, and false is returned.
        /// </summary>
        public bool decodeChars(char[] aEncodedChars, 
                        ref char[] aDecodedChars)
        {

            string pending_bits = "";

            byte outbyte = 0;
            int i;
            try
            {
                // Each decode starts empty, so getDecodedBytes and aDecodedChars hold its bytes alone.
                i_no_of_bytes_decoded = 0;
                arr_decoded_chars_in_bytes = null;
                aDecodedChars = null;
                long nos_chars = aEncodedChars.Length;
           
                // Length - 1 skips the trailing element. Example: T Q = = '\0' has length 5, the
                // count starts at 4, then [3] and [2] are both '=', so only T and Q are decoded.
                long nos_chars_nopad = nos_chars - 1;
            

                // An array with fewer than two elements, or with two elements and '=' first, gives
                // a negative index here, which throws into the catch.
                if (aEncodedChars[(int)(nos_chars - 2)] == '=')
                {
                    nos_chars_nopad = nos_chars_nopad - 1;

                    if (aEncodedChars[(int)(nos_chars - 3)] == '=')
                        nos_chars_nopad = nos_chars_nopad - 1;
                }

                for (i = 1; i <= nos_chars_nopad; i++)
                {
                    char _6bit = aEncodedChars[i - 1];
                    int decEquiv = getDecEquiv(_6bit);
                    // A character outside the alphabet stops the decode, and the bytes produced
                    // before it stay in the fields.
                    if (decEquiv < 0)
                        throw new FormatException("Character " + i + " is not in the Base64 alphabet");

                    pending_bits = pending_bits +convertDec26BitString(decEquiv);
                 

                    // pending_bits moves through 6, 12→4, 10→2 and 8→0 characters, so taking one
                    // byte per call is enough and it never holds more than 12.
                    if (canGetAByte(ref pending_bits, ref outbyte))
                    {
                        i_no_of_bytes_decoded = i_no_of_bytes_decoded + 1;
                        //simple procedure used to redimension arrays
                        //contents within the array can be modified
                        //in this case appending a new byte
                        Array.Resize<byte>(ref arr_decoded_chars_in_bytes, (int)i_no_of_bytes_decoded+1);

                        arr_decoded_chars_in_bytes[i_no_of_bytes_decoded - 1] = outbyte;
                        // One character a byte, as base64encode2 reads them with Strings.Asc.
                        Array.Resize<char>(ref aDecodedChars, (int)i_no_of_bytes_decoded + 1);
                        aDecodedChars[i_no_of_bytes_decoded - 1] = Strings.Chr(outbyte);
                        outbyte = 0;
                    }

                }
                return true;
            }
            catch(Exception ex)
            {
                Interaction.MsgBox(ex.Message,MsgBoxStyle.OkOnly, null);
                errDescription = ex.Message;
            }

            return false;

        }

       

        /// <summary>
        /// Same decoding as decodeChars, but each byte is also written to the file set by
        /// setDestFile4DecodedChars as soon as it is produced. If a bad character stops the loop,
        /// the bytes already written stay in the file.
        /// </summary>
        public bool decode(char[] aEncodedChars,
                        ref char[] aDecodedChars)
        {

            string pending_bits = "";

            byte outbyte = 0;
            int i;
            BinaryWriter binWriter=null;

            try
            {
                // Each decode starts empty, so getDecodedBytes and aDecodedChars hold its bytes alone.
                i_no_of_bytes_decoded = 0;
                arr_decoded_chars_in_bytes = null;
                aDecodedChars = null;
                long nos_chars = aEncodedChars.Length;

                long nos_chars_nopad = nos_chars - 1;

                // These checks run before the file is touched, so a too-short array fails without
                // deleting the old output.
                if (aEncodedChars[(int)(nos_chars - 2)] == '=')
                {
                    nos_chars_nopad = nos_chars_nopad - 1;

                    if (aEncodedChars[(int)(nos_chars - 3)] == '=')
                        nos_chars_nopad = nos_chars_nopad - 1;
                }

                try
                {
                    // File.OpenWrite does not truncate an existing file, so deleting it first
                    // keeps old bytes from remaining after the new output; errors from Delete are
                    // ignored.
                    System.IO.File.Delete(sDestFile4decodedChars);
                }
                catch (Exception ex)
                {

                }

               
                 binWriter = new BinaryWriter(
                   System.IO.File.OpenWrite(sDestFile4decodedChars));
                 for (i = 1; i <= nos_chars_nopad; i++)
                {
                    char _6bit = aEncodedChars[i - 1];
                    int decEquiv = getDecEquiv(_6bit);
                    if (decEquiv < 0)
                        throw new FormatException("Character " + i + " is not in the Base64 alphabet");

                    pending_bits = pending_bits + convertDec26BitString(decEquiv);


                    if (canGetAByte(ref pending_bits, ref outbyte))
                    {
                        // BinaryWriter.Write(byte) writes exactly one byte per decoded byte.
                        binWriter.Write(outbyte);
                        i_no_of_bytes_decoded = i_no_of_bytes_decoded + 1;
                        //simple procedure used to redimension arrays
                        //contents within the array can be modified
                        //in this case appending a new byte
                        Array.Resize<byte>(ref arr_decoded_chars_in_bytes, (int)i_no_of_bytes_decoded+1);

                        arr_decoded_chars_in_bytes[i_no_of_bytes_decoded - 1] = outbyte;
                        // One character a byte, as base64encode2 reads them with Strings.Asc.
                        Array.Resize<char>(ref aDecodedChars, (int)i_no_of_bytes_decoded + 1);
                        aDecodedChars[i_no_of_bytes_decoded - 1] = Strings.Chr(outbyte);
                        outbyte = 0;
                    }

                }

                 binWriter.Close();
                 binWriter = null;
                 return true;
            }
            catch (Exception ex)
            {
                // binWriter is still null if the failure came before or during opening the file.
                if (binWriter != null)
                    binWriter.Close();
                Interaction.MsgBox(ex.Message, MsgBoxStyle.OkOnly, null);
                errDescription = ex.Message;
            }

            return false;

        }


        //after this the member variable arrays available for the class for use
        //are arr_decoded_chars_in_bytes, i_no_of_bytes_decoded

        public bool getDecodedBytes(ref byte[] arr_bytes,ref long i_size_of_array)
        {
            try
            {
                // Hands back the field's array itself, not a copy; its length is one more than
                // i_size_of_array, and it is null when nothing was decoded. The next decode sets
                // the field to a new array, so an array returned earlier keeps its contents.
                arr_bytes = arr_decoded_chars_in_bytes;
                i_size_of_array = i_no_of_bytes_decoded;
                return true;
            }
            catch(Exception ex)
            {
                return false;
            }

        }
        /// <summary>
        /// When sBitsString holds at least 8 characters, converts the first 8 into xterByte, keeps
        /// the rest in sBitsString and returns true; otherwise it returns false and leaves both
        /// unchanged. Example: 010011010000 gives 77 (0x4D) and leaves 0000.
        /// </summary>
        private bool canGetAByte(ref string sBitsString, ref byte xterByte)
        {
            try
            {
                if (sBitsString.Length >= 8)
                {

                    string sBinNumberToConvert = "";
                    int i;
                    char[] tmp_bin_array = sBitsString.ToCharArray();

                    for (i = 1; i <= 8; i++)
                    {
                        sBinNumberToConvert = sBinNumberToConvert + tmp_bin_array[i - 1];
                    }
                    // The checked cast throws on a -1 from a failed conversion, and the catch then
                    // returns false with sBitsString not yet shortened.
                    xterByte = checked((byte)convertBinary2Decimal(sBinNumberToConvert));
                    sBitsString = "";

                    for (i = 9; i <= tmp_bin_array.Length; i++)
                    {
                        sBitsString = sBitsString + tmp_bin_array[i - 1];
                    }
                    return true;
                }
                else
                    return false;
            }
            catch (Exception ex)
            {
                errDescription = ex.Message;
                return false;
            }
         


        }

        /// <summary>
        /// Fills codes with the standard Base64 alphabet: A-Z for 0-25, a-z for 26-51, digits for
        /// 52-61, then '+' and '/'. Slot 64 keeps the default '\0', and getDecEquiv never searches
        /// it.
        /// </summary>
        public clsBase64Encode()
        {
                        sFileToEncode = "";
            sDestFile4decodedChars = "";
            i_no_of_bytes_decoded = 0;
            codes = new char[65];
            codes[0] = 'A';
            codes[1] = 'B';
            codes[2] = 'C';
            codes[3] = 'D';
            codes[4] = 'E';
            codes[5] = 'F';
            codes[6] = 'G';
            codes[7] = 'H';
            codes[8] = 'I';
            codes[9] = 'J';
            codes[10] = 'K';
            codes[11] = 'L';
            codes[12] = 'M';
            codes[13] = 'N';
            codes[14] = 'O';
            codes[15] = 'P';
            codes[16] = 'Q';
            codes[17] = 'R';
            codes[18] = 'S';
            codes[19] = 'T';
            codes[20] = 'U';
            codes[21] = 'V';
            codes[22] = 'W';
            codes[23] = 'X';
            codes[24] = 'Y';
            codes[25] = 'Z';
            codes[26] = 'a';
            codes[27] = 'b';
            codes[28] = 'c';
            codes[29] = 'd';
            codes[30] = 'e';
            codes[31] = 'f';
            codes[32] = 'g';
            codes[33] = 'h';
            codes[34] = 'i';
            codes[35] = 'j';
            codes[36] = 'k';
            codes[37] = 'l';
            codes[38] = 'm';
            codes[39] = 'n';
            codes[40] = 'o';
            codes[41] = 'p';
            codes[42] = 'q';
            codes[43] = 'r';
            codes[44] = 's';
            codes[45] = 't';
            codes[46] = 'u';
            codes[47] = 'v';
            codes[48] = 'w';
            codes[49] = 'x';
            codes[50] = 'y';
            codes[51] = 'z';
            codes[52] = '0';
            codes[53] = '1';
            codes[54] = '2';
            codes[55] = '3';
            codes[56] = '4';
            codes[57] = '5';
            codes[58] = '6';
            codes[59] = '7';
            codes[60] = '8';
            codes[61] = '9';
            codes[62] = '+';
            codes[63] = '/';
        }

    }
   }
