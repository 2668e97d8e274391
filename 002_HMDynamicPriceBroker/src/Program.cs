/*
 * Moves pricing requests from an input folder through a pricing call, then merges the answers into
 * dated JSON output files: one in the input folder and a copy in a preserved folder. Main rotates
 * and opens the log. It then repeatedly takes a matching input file, reads and deletes it, and
 * passes its text to processInputContents or processInputContentsInSets. A timed-out or busy
 * answer makes processInputContents wait and resend the same line items in smaller sets, down to
 * single items, which get a broker-made "not found" answer. Results are keyed by GSA flag, product
 * and option codes, merged over what the output files already hold, and written back whole. Static
 * fields hold the log writer, the set size for later files, and flags that limit each marker file
 * to one creation attempt per run.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Configuration;
using System.Reflection;
using Dynamic_Pricing;
using System.IO;
using System.Diagnostics;

using System.Web.Script.Serialization;
using System.Threading;

namespace HM_Dynamic_Price_Broker
{
    /// <summary>
    /// Main Class
    /// </summary>
    class Program
    {
        /// <summary>
        /// Shared by every WriteLineToStreamAndTrace call. Main opens it only after log rotation,
        /// so nothing can log through it before that point.
        /// </summary>
        static StreamWriter logWriter = null;
        /// <summary>
        /// Set on the first GATEWAYTIMEOUT answer, so the timeout marker is attempted and the
        /// breakout size switched only once per run.
        /// </summary>
        private static bool gatewayTimeOutReported;
        /// <summary>
        /// Set on the first unparseable web answer in processServiceResponse, so the
        /// GATEWAYUNREACHABLE marker is attempted only once per run.
        /// </summary>
        private static bool gatewayUnreachableReported;

        // Set to -1 for no breach out
        // 0 (or) 1 (and) -1 are not differentiated now - track single responses separately
        static int requestBreakoutSize = -1;

        /// <summary>
        /// Arguments in order are the log file path, input folder and preserved output folder, then
        /// optionally the input prefix, output prefix and pricing end point. Folders are joined to
        /// file names by plain concatenation, so they need a trailing separator for the files to
        /// land inside them.
        /// </summary>
        static void Main(string[] args)
        {
            // Without the three required paths there is no log file yet, so the message goes to
            // the trace alone.
            if (args.Length < 3)
            {
                Trace.WriteLine("Not enough arguments provided.");
                return;
            }

            String logFilePath = args[0];

            // Rotation runs before the writer opens, so the previous run's log moves to a numbered
            // slot instead of being replaced.
            try
            {
                //Shift Log Files
                shiftLogFiles(logFilePath);

                // A StreamWriter given only a path replaces any file already at that path.
                logWriter = new StreamWriter(logFilePath);

            }
            catch (Exception exc)
            {
                // Covers failures opening the log or reading the configuration during rotation;
                // the broker stops with no log file.
                Trace.WriteLine(exc.Message);
                return;
            }

            if (logWriter == null)
                return;

            WriteLineToStreamAndTrace("Log File created at path : " + logFilePath);

            WriteLineToStreamAndTrace("Broker process started with Command Line as : " + Environment.CommandLine);
            
            String inputFolder = args[1]; // "D:\\INPUT"
            String preservedOutputFolder = args[2];// "D:\\OUTPUT"

            // Both folders must already exist, otherwise the run ends here before any input file
            // is touched.
            if (!Directory.Exists(inputFolder) || !Directory.Exists(preservedOutputFolder))
                return;

            String inputFileNamePrefix = null;
            if (args.Length > 3)
                inputFileNamePrefix = args[3]; // Input Anet File , like DYN_FETCH_PRICE_INPUT

            // A fourth argument that is present always replaces the default, even when it is an
            // empty string.
            if (inputFileNamePrefix == null)
                inputFileNamePrefix = "HM_DYN_PRICE_FETCH_INPUT";

            WriteLineToStreamAndTrace("Input file name prefix found is : " + inputFileNamePrefix);

            String outputFileNamePrefix = null;
            if (args.Length > 4)
                outputFileNamePrefix = args[4]; // Output File , something like HM_DYN_PRICE_FETCH_OUTPUT

            if (outputFileNamePrefix == null)
                outputFileNamePrefix = "HM_DYN_PRICE_FETCH_OUTPUT";

            WriteLineToStreamAndTrace("Output file name prefix found is : " + outputFileNamePrefix);

            String dynPriceAPIEndPoint = null;
            // Stays null when not given and is passed on unchanged to the pricing call.
            if (args.Length > 5)
                dynPriceAPIEndPoint = args[5];

            WriteLineToStreamAndTrace("Dynamic Pricing API End Point provided by calling process is : " + dynPriceAPIEndPoint);
            
            // First scan. The same pattern is reused at the bottom of the loop, so it decides
            // every file this run handles.
            String[] filesToProcess = Directory.GetFiles(inputFolder, inputFileNamePrefix + "*.txt.*");

            // The folder is scanned again after each file, so files that arrive while the job runs
            // are also handled. A file that could not be deleted is left out of later scans, so it
            // is handled once. The loop ends when no other matching file is left.
            List<String> undeletedFiles = new List<String>();
            while ((filesToProcess.Length > 0))
            {
                // Takes whichever file the scan lists first; the list is not sorted here.
                String strFileToProcess = filesToProcess[0];

                WriteLineToStreamAndTrace("Input file found for processing is : " + strFileToProcess);

                StreamReader sr = null;
                String strInputFileContents = null;

                // A read failure leaves the contents null, so the file is still deleted below but
                // nothing is sent for it.
                try
                {
                    sr = new StreamReader(strFileToProcess);
                    strInputFileContents = sr.ReadToEnd();
                }
                catch (Exception exc)
                {
                    WriteLineToStreamAndTrace("Error occured while trying to read input file : " + exc.Message);
                }
                finally
                {
                    if (sr != null)
                        sr.Close();
                }

                //Delete input file
                try
                {
                    // The file is removed before its contents are priced, so a failure while
                    // pricing does not leave it to be read again; from here on the contents exist
                    // only in memory.
                    File.Delete(strFileToProcess);
                }
                catch (Exception exc)
                {
                    WriteLineToStreamAndTrace("Error occured while trying to delete considered input file : " + exc.Message);
                    undeletedFiles.Add(strFileToProcess);
                }

                if (strInputFileContents != null)
                {

                    // The breakout size stays -1 until the first gateway timeout.
                    // processInputContents then sets it to 10, and every later file is sent in
                    // sets of ten from the start.
                    if (requestBreakoutSize == -1)
                    {
                        processInputContents(strFileToProcess, inputFileNamePrefix, inputFolder, outputFileNamePrefix,
                            preservedOutputFolder, strInputFileContents, dynPriceAPIEndPoint);
                    }
                    else
                    {
                        processInputContentsInSets(strFileToProcess, inputFileNamePrefix, inputFolder, outputFileNamePrefix,
                            preservedOutputFolder, strInputFileContents, dynPriceAPIEndPoint, requestBreakoutSize);
                    }

                }

                filesToProcess = Directory.GetFiles(inputFolder, inputFileNamePrefix + "*.txt.*").Except(undeletedFiles).ToArray();
            }

            WriteLineToStreamAndTrace("No more Input files for processing, hence closing.");
            // Closing flushes the log; WriteLineToStreamAndTrace must not be called after this.
            logWriter.Close();
        }

        //Process Output will be written at end of processing all sets
        private static void processInputContents(string strFileToProcess, string inputFileNamePrefix, string inputFolder, String outputFileNamePrefix, 
            String preservedOutputFolder, string strInputFileContents, String dynPriceAPIEndPoint, int setSize = -1)
        {
            // Sends one request body and routes the answer. A GATEWAYTIMEOUT string, or a
            // SystemBusy value other than "0", causes a 30-second wait and a retry in smaller
            // sets. Any other answer goes to processServiceResponse to be merged into the output
            // files. setSize is -1 for a whole file, otherwise the size of the set these contents
            // came from, and it decides the next retry step.
            WriteLineToStreamAndTrace("Input Json max set size : " + setSize);

            String strResult = DynamicPricingMethods.getPriceForLineItems(strInputFileContents, dynPriceAPIEndPoint);

            // Only the first timeout in a run switches later files to sets of 10 and tries to
            // create the marker; the current contents still go through the retry below.
            if (strResult == "GATEWAYTIMEOUT" && !Program.gatewayTimeOutReported)
            { 
                Program.gatewayTimeOutReported = true;
                Program.requestBreakoutSize = 10;

                try
                {
                    // The marker name is appended straight to the input folder path. Dispose
                    // closes the new empty file at once so it is not held open. A failure to
                    // create it is ignored.
                    File.Create(inputFolder + "GATEWAYTIMEOUT").Dispose();
                }
                catch (System.Exception) { }
            }

            // Stays false when the answer does not parse or has no SystemBusy key.
            bool isDynPriceUiSystemBusy = false;

            //Better to deserialize in caller - but this is simple to multple input request calls
            JavaScriptSerializer serializer = new JavaScriptSerializer();
            // Int32.MaxValue lifts the serializer's default length limit so large batch answers
            // can be parsed.
            serializer.MaxJsonLength = Int32.MaxValue;
            dynamic inputParse = null;

            try
            {
                // A plain GATEWAYTIMEOUT string is not JSON, so for that answer this throws and
                // the catch below only logs it; the timeout test further down still routes it.
                inputParse = serializer.Deserialize<dynamic>(strResult);

                if (inputParse != null)
                {
                    // The cast expects the answer to be a JSON object. The scan stops at the first
                    // SystemBusy key, whatever its value.
                    foreach (KeyValuePair<string, dynamic> input in (Dictionary<string, dynamic>)inputParse)
                    {
                        if (input.Key == "SystemBusy")
                        {
                            // Compared as text, so a numeric 0 and the string "0" both mean not
                            // busy. Any other value, including false or an empty string, counts as
                            // busy.
                            if (input.Value.ToString() != "0")
                            {
                                isDynPriceUiSystemBusy = true;
                                break;
                            }
                            else 
                                break;
                        }
                    }
                }

            }
            catch (Exception exc)
            {
                // Logged only; with the busy flag still false, a non-timeout answer goes on to
                // processServiceResponse, which parses it again.
                WriteLineToStreamAndTrace("Web response couldn't be parsed : " + exc.Message);
                WriteLineToStreamAndTrace("Web response  : " + strResult);
            }

            // Retry chain: a whole file (setSize -1) is split into sets of 5, a set of 5 or 10 is
            // split into single items, and a single item that still fails goes to
            // processFailedSingleResponse. Example: 12 items time out and become sets of 5, 5 and
            // 2; a set of 5 that fails again becomes five single calls.
            if (strResult == "GATEWAYTIMEOUT" || isDynPriceUiSystemBusy) //GATEWAYUNREACHABLE is different - if none of the input End points served the request
            {
                // Blocking wait before each resend. Every failing level adds 30 seconds per call,
                // so a deep retry chain slows the whole file.
                Thread.Sleep(30000);//Sleep for 30 seconds

                WriteLineToStreamAndTrace("Server response timed out (or server returned incomplete response) for following input : " + strInputFileContents);
                //We shouldn't simply abort file processing on first failure (for batch file > 50 error will occur consistently)
                //Speical processing for single requests - and then abort.
                if (setSize != 1)
                    processInputContentsInSets(strFileToProcess, inputFileNamePrefix, inputFolder, outputFileNamePrefix,
                        preservedOutputFolder, strInputFileContents, dynPriceAPIEndPoint, setSize == -1 ? 5 : 1) ;
                else
                    processFailedSingleResponse(strFileToProcess, inputFileNamePrefix, inputFolder, outputFileNamePrefix,preservedOutputFolder, strInputFileContents);

                return;
            }
                

            // Reached only by an answer that is neither a timeout nor busy, including one that
            // failed to parse.
            processServiceResponse(strFileToProcess, inputFileNamePrefix, inputFolder, outputFileNamePrefix,
                            preservedOutputFolder, strResult, strInputFileContents);
        }

        /// <summary>
        /// Splits the OrderLineItemList of one request into consecutive sets of setSize items.
        /// Every other top-level field is kept, and each set is sent through processInputContents
        /// with the same setSize. Unparseable input is logged and dropped, so it produces no
        /// output.
        /// </summary>
        private static void processInputContentsInSets(string strFileToProcess, string inputFileNamePrefix, string inputFolder, String outputFileNamePrefix,
            String preservedOutputFolder, string strInputFileContents, String dynPriceAPIEndPoint, int setSize)
        {
            JavaScriptSerializer serializer = new JavaScriptSerializer();
            serializer.MaxJsonLength = Int32.MaxValue;

            dynamic inputParse = null;

            try { inputParse = serializer.Deserialize<dynamic>(strInputFileContents);  }
            catch (Exception exc)
            {
                WriteLineToStreamAndTrace("Input Json couldn't be parsed : " + exc.Message);
                WriteLineToStreamAndTrace("Input Json couldn't be parsed : " + strInputFileContents);
                return;
            }

            if (inputParse != null)
            {
                // Each entry is a key/value pair of the parsed top-level request object.
                foreach (dynamic input in inputParse)
                {                    
                    KeyValuePair<string, dynamic> lineItemPair = input;

                    if (lineItemPair.Key == "OrderLineItemList")
                    {
                        // Mono's serializer gives an ArrayList where .NET gives object[], so the items are copied into an array.
                        dynamic[] lineItemArray = ((System.Collections.IEnumerable)lineItemPair.Value).Cast<dynamic>().ToArray(); //Anet's input : LineItems are Array of type CGAAAA

                        dynamic[] lineItemArrayCopy = (dynamic[])lineItemArray.Clone();

                        // An empty list yields no sets and no call, so nothing is written for this
                        // file.
                        if (lineItemArray.Length == 0)
                            break; //Impossible actually

                        int noOfLineItems = lineItemArray.Length;

                        // Example: 12 items with setSize 5 give ceil(2.4) = 3 sets, covering items
                        // 0-4, 5-9 and 10-11.
                        int noOfSets = (Int32)Math.Ceiling(noOfLineItems * 1.0 / setSize);

                        // The dictionary being enumerated is reused as the template for every set,
                        // with only its OrderLineItemList swapped out.
                        var data = inputParse as Dictionary<string, dynamic>;

                        for (int idx = 0; idx < noOfSets; idx++)
                        {
                            // Removing first lets the Add below succeed on every pass, since Add
                            // on an existing key throws.
                            data.Remove("OrderLineItemList");
                            List<dynamic> lineItemsForSet = new List<dynamic>();

                            int copyIdx = 0;

                            // Starts at the set's first index and stops after setSize items or at
                            // the end of the list, so the last set may be shorter.
                            for (int lineItemIdx = idx*setSize; lineItemIdx < noOfLineItems; lineItemIdx++)
                            {
                                if (copyIdx == setSize)
                                    break;

                                if (lineItemIdx < lineItemArrayCopy.Length)
                                    lineItemsForSet.Add(lineItemArrayCopy[lineItemIdx]);

                                copyIdx++;
                            }

                            // Stored as an array so the serializer writes a JSON array.
                            data.Add("OrderLineItemList", lineItemsForSet.ToArray());

                            // Serialized before the next pass replaces the list, so each call gets
                            // its own snapshot of the request.
                            String inputJsonForSet = serializer.Serialize(data);

                            // A set that times out again is split further inside
                            // processInputContents, so this call may recurse before the next set
                            // is sent.
                            processInputContents(strFileToProcess, inputFileNamePrefix, inputFolder, outputFileNamePrefix,
                            preservedOutputFolder, inputJsonForSet, dynPriceAPIEndPoint, setSize);


                        }

                        // Required: the dictionary was changed while the foreach over it is still
                        // open, and a further step of that foreach would throw.
                        break;

                    }
                }
            }
        }

        /// <summary>
        /// Handles a request that timed out even as a single item. Every line item in it gets a
        /// broker-made ReturnCode 2 answer, which replaces any stored answer for its key in both
        /// output files.
        /// </summary>
        private static void processFailedSingleResponse(string strFileToProcess, string inputFileNamePrefix, string inputFolder, String outputFileNamePrefix,
            String preservedOutputFolder, string strInputFileContents)
        {

            WriteLineToStreamAndTrace("Server response timed out for single SKU input : " + strInputFileContents);

            //Build output file name from input file name
            String payloadName = Path.GetFileNameWithoutExtension(strFileToProcess);
            payloadName = payloadName.Replace(inputFileNamePrefix, "");
            // Example: "HM_DYN_PRICE_FETCH_INPUT_0123456789.txt.1" loses its last extension, then
            // the prefix, leaving "_0123456789.txt". Substring(1, 10) skips the first character
            // and keeps "0123456789". Fewer than eleven characters left here makes Substring
            // throw.
            payloadName = payloadName.Substring(1, 10);

            // The day-stamped name (dd-MM-yyyy) groups all answers for one payload and day into
            // one file, which is why existing content is read and merged below.
            String strOutputFileName = inputFolder + outputFileNamePrefix + "_" + payloadName + "_" + DateTime.Now.ToString("dd-MM-yyyy") + ".txt";

            WriteLineToStreamAndTrace("Output file name for writing/merging result to is : " + strOutputFileName);

            String preservedStrOutputFileName = preservedOutputFolder + outputFileNamePrefix + "_" + payloadName + "_" + DateTime.Now.ToString("dd-MM-yyyy") + ".txt";

            WriteLineToStreamAndTrace("Preserved output file name for writing/merging result to is : " + preservedStrOutputFileName);

            //Check output file
            if (File.Exists(strOutputFileName))
            {
                WriteLineToStreamAndTrace("Output file already exists.");
            }
            else
            {
                WriteLineToStreamAndTrace("Output file will be created.");
            }

            //Check preserved output file
            if (File.Exists(preservedStrOutputFileName))
            {
                WriteLineToStreamAndTrace("Preserved output file already exists.");
            }
            else
            {
                WriteLineToStreamAndTrace("Preserved output file will be created.");
            }


            JavaScriptSerializer serializer = new JavaScriptSerializer();
            serializer.MaxJsonLength = Int32.MaxValue;

            dynamic inputParse = null;

            try
            {
                // If this parse fails, no line items are added, but both output files are still
                // rewritten with their existing entries.
                inputParse = serializer.Deserialize<dynamic>(strInputFileContents);
            }
            catch (Exception exc)
            {
                WriteLineToStreamAndTrace("Input Json couldn't be parsed : " + exc.Message);
                WriteLineToStreamAndTrace("Input Json : " + strInputFileContents);
            }

            Dictionary<string, dynamic> resolvedDynPriceSet = new Dictionary<string, dynamic>();
            // Loaded first so answers from earlier sets of the same file, or earlier runs that
            // day, are kept.
            ReadExistingPriceSetFromFile(resolvedDynPriceSet, strOutputFileName);

            Dictionary<string, dynamic> preservedDynPriceSet = new Dictionary<string, dynamic>();
            ReadExistingPriceSetFromFile(preservedDynPriceSet, preservedStrOutputFileName);

            if (inputParse != null)
            {
                // One dictionary instance is shared as the value of every key it is stored under.
                Dictionary<string, dynamic> price0Response = new Dictionary<string, dynamic>();
                price0Response.Add("ReturnCode", "2");
                price0Response.Add("ReturnMessage", "PRODUCT NOT FOUND - TIMED OUT - RESPONSE DECIDED BY BROKER PROCESS");

                foreach (dynamic request in inputParse)
                {
                    if (request.Key == "OrderLineItemList")
                    {
                        dynamic lineItemArray = request.Value;

                        foreach (dynamic lineItem in lineItemArray)
                        {
                            string gsa = null;
                            string lineItemNumber = null;
                            string prd = null;
                            string opn = null;

                            // Keys are matched exactly; each value used is turned to text with
                            // ToString.
                            foreach (KeyValuePair<string, dynamic> lineItemPair in lineItem)
                            {
                                if (lineItemPair.Key == "GSAInd")
                                {
                                    gsa = lineItemPair.Value.ToString();                                    
                                }
                                else if (lineItemPair.Key == "LineItemNumber")
                                {
                                    lineItemNumber = lineItemPair.Value.ToString();
                                }
                                else if (lineItemPair.Key == "ProductNumber")
                                {
                                    prd = lineItemPair.Value.ToString();
                                }
                                else if (lineItemPair.Key == "OptionList")
                                {
                                    dynamic optionArray = lineItemPair.Value;

                                    foreach (dynamic option in optionArray)
                                    {
                                        foreach (KeyValuePair<string, dynamic> optionPair in option)
                                        {
                                            if (optionPair.Key == "Code")
                                            {
                                                // Option codes are appended in list order with no
                                                // separator. With no options, opn stays null and
                                                // adds nothing to the key.
                                                opn = opn + optionPair.Value.ToString();
                                            }
                                        }
                                    }
                                }
                            }

                            // Example: GSAInd "N", ProductNumber "P100" and option codes "A1" and
                            // "B2" give "N_P100A1B2". Concatenation with a char always yields a
                            // non-null string.
                            string key = gsa + '_' + prd + opn;
                            // Remove then Add lets a repeated key overwrite the stored answer
                            // instead of making Add throw on a duplicate.
                            resolvedDynPriceSet.Remove(key);
                            preservedDynPriceSet.Remove(key);

                            if (key != null && price0Response != null)
                            {
                                resolvedDynPriceSet.Add(key, price0Response);
                            }

                            if (key != null && price0Response != null)
                            {
                                preservedDynPriceSet.Add(key, price0Response);
                            }
                        }
                    }
                }
            }

            // Strips per-request identifiers, so stored answers depend only on their key.
            RemoveUnnecessaryFieldsFromResponse(resolvedDynPriceSet);
            RemoveUnnecessaryFieldsFromResponse(preservedDynPriceSet);

            string strOutput = serializer.Serialize(resolvedDynPriceSet);
            string preservedStrOutput = serializer.Serialize(preservedDynPriceSet);

            // Each file is overwritten with the full merged set, not appended to.
            writeContentsToOutputFile(strOutputFileName, strOutput);
            writeContentsToOutputFile(preservedStrOutputFileName, preservedStrOutput);

        }

        /// <summary>
        /// Merges one pricing answer into both dated output files. A top-level ReturnCode of "94"
        /// gives every line item the same "Effective Date Not Supported" entry. Otherwise each line
        /// item takes the entry in OrderLineItemResults with the same LineItemNumber. Keys and file
        /// names are built as in processFailedSingleResponse.
        /// </summary>
        private static void processServiceResponse(string strFileToProcess, string inputFileNamePrefix, string inputFolder, String outputFileNamePrefix,
            String preservedOutputFolder, string strResult, string strInputFileContents)
        {

            //Build output file name from input file name
            String payloadName = Path.GetFileNameWithoutExtension(strFileToProcess);
            payloadName = payloadName.Replace(inputFileNamePrefix, "");
            // Same naming rule as processFailedSingleResponse: at least eleven characters must
            // follow the input prefix, or Substring throws.
            payloadName = payloadName.Substring(1, 10);

            String strOutputFileName = inputFolder + outputFileNamePrefix + "_" + payloadName + "_" + DateTime.Now.ToString("dd-MM-yyyy") + ".txt";

            WriteLineToStreamAndTrace("Output file name for writing/merging result to is : " + strOutputFileName);

            String preservedStrOutputFileName = preservedOutputFolder + outputFileNamePrefix + "_" + payloadName + "_" + DateTime.Now.ToString("dd-MM-yyyy") + ".txt";

            WriteLineToStreamAndTrace("Preserved output file name for writing/merging result to is : " + preservedStrOutputFileName);

            //Check output file
            if (File.Exists(strOutputFileName))
            {
                WriteLineToStreamAndTrace("Output file already exists.");
            }
            else
            {
                WriteLineToStreamAndTrace("Output file will be created.");
            }

            //Check preserved output file
            if (File.Exists(preservedStrOutputFileName))
            {
                WriteLineToStreamAndTrace("Preserved output file already exists.");
            }
            else
            {
                WriteLineToStreamAndTrace("Preserved output file will be created.");
            }

            //The following lines read responses from web (successful response) or responses are prepared manually

            JavaScriptSerializer serializer = new JavaScriptSerializer();
            serializer.MaxJsonLength = Int32.MaxValue;

            dynamic outputParse = null;
            try
            {
                // The only caller routes GATEWAYTIMEOUT away first, so a parse failure here means
                // the answer is not JSON.
                outputParse = serializer.Deserialize<dynamic>(strResult);
            }
            catch (Exception exc)
            {
                WriteLineToStreamAndTrace("Web response couldn't be parsed : " + exc.Message);
                WriteLineToStreamAndTrace("Input Json : " + strInputFileContents);
                WriteLineToStreamAndTrace("Web Service response: " + strResult);

                // The first unparseable answer of the run tries to create an empty
                // GATEWAYUNREACHABLE marker in the input folder.
                if (strResult != "GATEWAYTIMEOUT" && !Program.gatewayUnreachableReported)
                {
                    Program.gatewayUnreachableReported = true;

                    try
                    {
                        File.Create(inputFolder + "GATEWAYUNREACHABLE").Dispose();
                    }
                    catch (System.Exception) { }
                }
            }
            
            dynamic inputParse = null;

            try
            {
                inputParse = serializer.Deserialize<dynamic>(strInputFileContents);
            }
            catch (Exception exc)
            {
                WriteLineToStreamAndTrace("Input Json couldn't be parsed : " + exc.Message);
                WriteLineToStreamAndTrace("Input Json : " + strInputFileContents);
            }

            //Have a common dictionary for output for more resilience
            Dictionary<string, dynamic> resolvedDynPriceSet = new Dictionary<string, dynamic>();
            // Loaded before merging so that sets of one file, handled one after another, add up in
            // the files.
            ReadExistingPriceSetFromFile(resolvedDynPriceSet, strOutputFileName);

            Dictionary<string, dynamic> preservedDynPriceSet = new Dictionary<string, dynamic>();
            ReadExistingPriceSetFromFile(preservedDynPriceSet, preservedStrOutputFileName);

            bool isEffectiveDateNotSupported = false;

            // If either side failed to parse, both merges are skipped and the files are rewritten
            // with their existing entries alone.
            if (inputParse != null && outputParse != null)
            {
                //Handling 94 for invalid date here

                if (outputParse != null)
                {
                    foreach (dynamic output in outputParse)
                    {
                        // Compared as text, so a numeric 94 and the string "94" both match.
                        if (output.Key == "ReturnCode" && output.Value.ToString() == "94")
                        {
                            isEffectiveDateNotSupported = true;

                            #region init output response 

                            //Currently there is no Vendor End Point manipulation inside inner code - wwith multiple vendor end points - need to handle that
                            //May be current code can run only with one input file ending with single END POINT

                            //Come up with one Price = 0 response here - manually
                            Dictionary<string, dynamic> price0Response = new Dictionary<string, dynamic>();
                            price0Response.Add("ReturnCode", "94");
                            price0Response.Add("ReturnMessage", "Effective Date Not Supported");

                            #endregion

                            foreach (dynamic request in inputParse) //Inputs Parsing will yield only one iteration
                            {
                                if (request.Key == "OrderLineItemList")
                                {
                                    dynamic lineItemArray = request.Value;

                                    //The following loop should yield only one iteration, if line item is for single gsa_product_option
                                    foreach (dynamic lineItem in lineItemArray)
                                    {
                                        string gsa = null;
                                        string lineItemNumber = null;
                                        string prd = null;
                                        string opn = null;

                                        foreach (KeyValuePair<string, dynamic> lineItemPair in lineItem)
                                        {
                                            if (lineItemPair.Key == "GSAInd")
                                            {
                                                gsa = lineItemPair.Value.ToString();
                                            }
                                            else if (lineItemPair.Key == "LineItemNumber")
                                            {
                                                lineItemNumber = lineItemPair.Value.ToString();
                                            }
                                            else if (lineItemPair.Key == "ProductNumber")
                                            {
                                                prd = lineItemPair.Value.ToString();
                                            }
                                            else if (lineItemPair.Key == "OptionList")
                                            {
                                                dynamic optionArray = lineItemPair.Value;

                                                foreach (dynamic option in optionArray)
                                                {
                                                    foreach (KeyValuePair<string, dynamic> optionPair in option)
                                                    {
                                                        if (optionPair.Key == "Code")
                                                        {
                                                            opn = opn + optionPair.Value.ToString();
                                                        }
                                                    }
                                                }
                                            }
                                        }

                                        //Determine key
                                        string key = gsa + '_' + prd + opn;

                                        resolvedDynPriceSet.Remove(key);
                                        preservedDynPriceSet.Remove(key);

                                        if (key != null && price0Response != null)
                                        {
                                            resolvedDynPriceSet.Add(key, price0Response);
                                        }

                                        if (key != null && price0Response != null)
                                        {
                                            preservedDynPriceSet.Add(key, price0Response);
                                        }

                                    }
                                }
                            }
                            // One code 94 is enough; the scan of the answer stops here.
                            break;
                        }

                    }
                }
            }

            // The effective-date flag keeps the per-item merge from overwriting the code 94
            // entries just stored.
            if (!isEffectiveDateNotSupported && inputParse != null && outputParse != null)
            {
                foreach (KeyValuePair<string, dynamic> request in inputParse) //Inputs Parsing will yield only one iteration
                {
                    if (request.Key == "OrderLineItemList")
                    {
                        dynamic lineItemArray = request.Value;

                        //The following loop should yield only one iteration, if line item is for single gsa_product_option
                        foreach (dynamic lineItem in lineItemArray)
                        {
                            string gsa = null;
                            string lineItemNumber = null;
                            string prd = null;
                            string opn = null;

                            foreach (KeyValuePair<string, dynamic> lineItemPair in lineItem)
                            {
                                if (lineItemPair.Key == "GSAInd")
                                {
                                    gsa = lineItemPair.Value.ToString();
                                }
                                else if (lineItemPair.Key == "LineItemNumber")
                                {
                                    lineItemNumber = lineItemPair.Value.ToString();
                                }
                                else if (lineItemPair.Key == "ProductNumber")
                                {
                                    prd = lineItemPair.Value.ToString();
                                }
                                else if (lineItemPair.Key == "OptionList")
                                {
                                    dynamic optionArray = lineItemPair.Value;

                                    foreach (dynamic option in optionArray)
                                    {
                                        foreach (KeyValuePair<string, dynamic> optionPair in option)
                                        {
                                            if (optionPair.Key == "Code")
                                            {
                                                opn = opn + optionPair.Value.ToString();
                                            }

                                        }
                                    }
                                }
                            }

                            //Determine key
                            string key = gsa + '_' + prd + opn;

                            //Write final output
                            resolvedDynPriceSet.Remove(key);
                            preservedDynPriceSet.Remove(key);

                            // Matched by LineItemNumber as text, so 3 in the answer matches "3" in
                            // the request.
                            dynamic priceResponse = FindPriceResponse(outputParse, lineItemNumber);

                            // When no result matches, the key was already removed above, so an
                            // older stored answer for it is dropped from both files.
                            if (key != null && priceResponse != null)
                            {
                                resolvedDynPriceSet.Add(key, priceResponse);
                            }

                            if (key != null && priceResponse != null)
                            {
                                preservedDynPriceSet.Add(key, priceResponse);
                            }
                            
                        } //For Each in Line Item Netsted
                    }
                }
            }

            // Also runs on entries loaded from the files; removing a field that is not there does
            // nothing.
            RemoveUnnecessaryFieldsFromResponse(resolvedDynPriceSet);
            RemoveUnnecessaryFieldsFromResponse(preservedDynPriceSet);

            string strOutput = serializer.Serialize(resolvedDynPriceSet);
            string preservedStrOutput = serializer.Serialize(preservedDynPriceSet);

            writeContentsToOutputFile(strOutputFileName, strOutput);
            writeContentsToOutputFile(preservedStrOutputFileName, preservedStrOutput);
        }

        /// <summary>
        /// Replaces the file's contents with the given text. A failure is logged and not raised, so
        /// processing goes on.
        /// </summary>
        private static void writeContentsToOutputFile(String filePath, String contentOutput)
        {
            WriteLineToStreamAndTrace("Writing contents to output file : " + filePath);

            StreamWriter sw = null;

            try
            {
                // A StreamWriter given only a path creates or truncates the file.
                sw = new StreamWriter(filePath);
                sw.Write(contentOutput);
            }
            catch (Exception exc)
            {
                WriteLineToStreamAndTrace("Error occured while trying to write file : " + exc.Message);
            }
            finally
            {
                if (sw != null)
                    sw.Close();
            }
        }

        //Move Log Files
        private static void shiftLogFiles(string filePath)
        {
            // Rotates earlier logs: the current log becomes name0, name0 becomes name1, and so on
            // up to nameN, where N is LogsToRetain. Example with N = 2 and broker.log: i = 2
            // deletes broker2.log and moves broker1.log there, i = 1 moves broker0.log to
            // broker1.log, and i = 0 moves broker.log to broker0.log.
            String fileName = Path.GetFileNameWithoutExtension(filePath);
            // A backslash is appended by hand, which fits Windows paths.
            String directory = Path.GetDirectoryName(filePath) + "\\";
            String ExtensionWithDot = Path.GetExtension(filePath);

            int noOfLogFilesToRetain = 100;

            // LogsToRetain comes from the executable's own config file, and 100 is used when the
            // value is missing or not a number.
            if (!Int32.TryParse(ConfigurationManager.OpenExeConfiguration(Assembly.GetExecutingAssembly().Location).AppSettings.Settings["LogsToRetain"]?.Value, out noOfLogFilesToRetain))
                noOfLogFilesToRetain = 100;

            // Counting down is required: each step first frees its target slot and then moves the
            // next lower file into it. A negative setting makes the loop skip, so no rotation
            // happens.
            for (int i = noOfLogFilesToRetain; i > -1; i--)
            {
                // For i = 0 the old name is the unnumbered current log; otherwise it is the slot
                // one below.
                string nameOld = directory + fileName + ((i == 0) ? "" : (i - 1).ToString()) + ExtensionWithDot;
                string nameNew = directory + fileName + i + ExtensionWithDot;

                try
                {
                    //Delete New File
                    if (File.Exists(nameNew))
                    {
                        File.Delete(nameNew);
                    }

                    //Rename Exiting File
                    if (File.Exists(nameOld))
                    {
                        // Errors are caught per step, so one locked file leaves a gap but the
                        // other steps still run.
                        File.Move(nameOld, nameNew);
                    }
                }
                catch (Exception exc)
                {
                    // The log file is not open yet, so this goes to the trace alone.
                    Trace.WriteLine("Error during renaming of log file : " + exc.Message);
                }
            }
        }

        /// <summary>
        /// Removes LineItemNumber and LineItemIdentifier from every stored answer in place. Each
        /// value must be a dictionary, as parsed JSON objects are.
        /// </summary>
        private static void RemoveUnnecessaryFieldsFromResponse(Dictionary<string, dynamic> resolvedDynPriceSet)
        {
            foreach (KeyValuePair<string, dynamic> pair in resolvedDynPriceSet)
            {
                Dictionary<string, dynamic> priceResponse = (Dictionary<string, dynamic>)pair.Value;

                if (priceResponse != null)
                {
                    priceResponse.Remove("LineItemNumber");
                    priceResponse.Remove("LineItemIdentifier");
                }
            }
        }

        /// <summary>
        /// Read whatever exists at output file and consider that as resolved price set 
        /// Handling batch requests incrementally.
        /// </summary>
        private static void ReadExistingPriceSetFromFile(Dictionary<string, dynamic> resolvedDynPriceSet, String strPath)
        {
            // A missing file leaves the dictionary unchanged, so the merge starts empty.
            if (!File.Exists(strPath))
                return;

            WriteLineToStreamAndTrace("Reading contents of existing output file : " + strPath);

            StreamReader sr = null;
            String strContents = null;

            try
            {
                sr = new StreamReader(strPath);
                strContents = sr.ReadToEnd();
            }
            catch (Exception exc)
            {
                WriteLineToStreamAndTrace("Error occured while trying to read file : " + exc.Message);
            }
            finally
            {
                if (sr != null)
                    sr.Close();
            }

            // Null here means the read failed, so nothing is merged.
            if (strContents != null)
            {
                JavaScriptSerializer serializer = new JavaScriptSerializer();
                serializer.MaxJsonLength = Int32.MaxValue;

                dynamic outputParse = null;

                // An empty or partly written file gives nothing to merge, and is overwritten.
                try { outputParse = serializer.Deserialize<dynamic>(strContents); }
                catch (Exception exc)
                {
                    WriteLineToStreamAndTrace("Existing output file couldn't be parsed : " + exc.Message);
                }

                if (outputParse != null)
                foreach (dynamic output in outputParse)
                {
                    KeyValuePair<string, dynamic> outputPair = output;

                    // Entries with null values are not loaded, so they vanish when the file is
                    // rewritten.
                    if (outputPair.Key != null && outputPair.Value != null)
                        resolvedDynPriceSet.Add(outputPair.Key, outputPair.Value);
                }
            }
        }

        /// <summary>
        /// Returns the first object in the answer's OrderLineItemResults array whose
        /// LineItemNumber, as text, equals lineItemNumber, or null when none matches. A null
        /// lineItemNumber matches nothing.
        /// </summary>
        private static Dictionary<string, dynamic> FindPriceResponse(Dictionary<string, dynamic> responseSet, String lineItemNumber)
        {
            foreach (KeyValuePair<string, dynamic> responseSetPair in responseSet)
            {
                if (responseSetPair.Key == "OrderLineItemResults")
                {
                    dynamic orderLineItemResultArray = responseSetPair.Value;

                    foreach (dynamic orderLineItemResult in orderLineItemResultArray)
                    {
                        Dictionary<string, dynamic> priceResponse = (Dictionary<string, dynamic>)orderLineItemResult;

                        foreach (KeyValuePair<string, dynamic> priceResponsePair in priceResponse)
                        {
                            if (priceResponsePair.Key == "LineItemNumber" && priceResponsePair.Value.ToString() == lineItemNumber)
                            {
                                //Return this as result
                                return priceResponse;
                            }
                        }
                    }
                }
            }

            return null;
        }

        private static void WriteLineToStreamAndTrace(string line)
        {
            // Prefixes each line with a time stamp in dd-MMM-yyyy_HH-mm-ss.fff form.
            line = "[" + DateTime.Now.ToString("dd-MMM-yyyy_HH-mm-ss.fff") + "]" + line;

            logWriter.WriteLine(line);

            // Flushed after every line so the log file is complete up to the last message even if
            // the process stops.
            logWriter.Flush();

            Trace.WriteLine(line);

            Trace.Flush();
        }
    }
}
