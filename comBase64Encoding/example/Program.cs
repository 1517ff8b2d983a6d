/*
 * Runs a command-line front end over clsBase64Encode. The first argument picks the command. The
 * argument count must match it exactly, or the usage text is printed with exit code 2. Each
 * command calls one coder method and prints its result. On a false answer the coder's
 * errDescription is printed and the exit code is 1.
 */
using System;
using comBase64Encoding;

namespace comBase64EncodingExample
{
    class Program
    {
        static int Main(string[] args)
        {
            var coder = new clsBase64Encode();
            char[] chars = null;
            long count = 0;
            byte[] bytes = null;
            bool ok;
            string command = args.Length > 0 ? args[0] : "";
            // Only decode also takes an output file, so "decode TWFu out.bin" needs three
            // arguments and every other command two.
            int argumentsWanted = command == "decode" ? 3 : 2;
            // A wrong count or no arguments at all turns the switch value into "", which falls
            // through to the usage message.
            switch (args.Length == argumentsWanted ? command : "")
            {
                case "encode":
                    ok = coder.base64encode(args[1], ref chars, ref count);
                    // Only the first count characters are printed, since count, not the array's
                    // length, gives the length of the result.
                    if (ok) Console.WriteLine(new string(chars, 0, (int)count));
                    break;
                case "encode-text":
                    ok = coder.base64encode2(args[1], ref chars, ref count);
                    if (ok) Console.WriteLine(new string(chars, 0, (int)count));
                    break;
                case "decode":
                    // The destination must be set before decode runs, because decode without one
                    // answers false.
                    coder.setDestFile4DecodedChars(args[2]);
                    // The decoders read the encoders' layout: the characters, then one spare element.
                    ok = coder.decode((args[1] + "\0").ToCharArray(), ref chars)
                        && coder.getDecodedBytes(ref bytes, ref count);
                    if (ok) Console.WriteLine(count + " bytes written to " + args[2]);
                    break;
                case "decode-text":
                    // With &&, getDecodedBytes runs only when decoding succeeded, and it supplies
                    // the byte count used for printing.
                    ok = coder.decodeChars((args[1] + "\0").ToCharArray(), ref chars)
                        && coder.getDecodedBytes(ref bytes, ref count);
                    if (ok) Console.WriteLine(new string(chars, 0, (int)count));
                    break;
                default:
                    Console.Error.WriteLine("usage: encode FILE | encode-text TEXT | decode BASE64 OUTFILE | decode-text BASE64");
                    return 2;
            }
            // Every case that reaches here has assigned ok. Exit code 1 tells a failed call apart
            // from the usage error's 2.
            if (!ok)
            {
                Console.Error.WriteLine(coder.errDescription);
                return 1;
            }
            return 0;
        }
    }
}
