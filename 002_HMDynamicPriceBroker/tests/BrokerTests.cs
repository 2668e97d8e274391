/*
 * Drives the broker end to end. Each test builds a BrokerTestRun, may start the Python pricing
 * stub with options, writes request files and runs the broker. It then checks the exit code, the
 * files left in the input and preserved folders, and the log. The cases cover merging several
 * inputs, per-item return codes, marker files for unreachable and timed-out end points, and log
 * rotation. They also cover runs that cannot delete an input, shift a log, or get enough
 * arguments.
 */
using System.Diagnostics;
using System.IO;
using System.Text.RegularExpressions;
using Xunit;
using static HMDynamicPriceBroker.Tests.BrokerTestRun;

namespace HMDynamicPriceBroker.Tests
{
    public class BrokerTests
    {
        [Fact]
        public void TwoInputFilesArePricedAndMergedIntoBothOutputFiles()
        {
            using (BrokerTestRun run = new BrokerTestRun())
            {
                run.StartStub();
                run.WriteInput("1", Request(Item(1, "TSK100", "GR", "W30"), Item(2, "CHR200", "ARM")));
                // These items reuse line numbers 1 and 2 from the first file; all four are
                // expected back, so entries are keyed by product and options rather than line
                // number.
                run.WriteInput("2", Request(Item(1, "FIL300"), Item(2, "NOSUCH")));

                Assert.Equal(0, run.RunBroker());

                // The pattern matches only names starting with the input prefix, so it checks that
                // the inputs were consumed while the output file, with its own prefix, stays.
                Assert.Empty(Directory.GetFiles(run.InputFolder, InputPrefix + "*"));
                // Both folders are expected to hold the same merged output file.
                foreach (string folder in new[] { run.InputFolder, run.PreservedFolder })
                {
                    var output = run.Output(folder);
                    Assert.Equal(4, output.Count);
                    var desk = Entry(output, "N_TSK100GRW30");
                    Assert.Equal("0", desk["ReturnCode"]);
                    Assert.Equal("535.00", desk["ListPrice"]);
                    Assert.Equal("374.50", desk["NetPrice"]);
                    // The line item fields of the request are expected to be left out of each
                    // entry.
                    Assert.False(desk.ContainsKey("LineItemNumber"));
                    Assert.False(desk.ContainsKey("LineItemIdentifier"));
                    Assert.Equal("612.50", Entry(output, "N_CHR200ARM")["NetPrice"]);
                    Assert.Equal("320.00", Entry(output, "N_FIL300")["ListPrice"]);
                    // An unknown product still gets an entry, with ReturnCode 2, instead of being
                    // dropped.
                    Assert.Equal("2", Entry(output, "N_NOSUCH")["ReturnCode"]);
                }
            }
        }

        [Fact]
        public void ReturnCode94AnswersEveryItemOfTheRequest()
        {
            using (BrokerTestRun run = new BrokerTestRun())
            {
                run.StartStub();
                // The request carries an EffectiveDate besides its items; the test expects code 94
                // and its message on both items.
                run.WriteInput("1", "{\"EffectiveDate\":\"2001-01-01\",\"OrderLineItemList\":[" + Item(1, "TSK100") + "," + Item(2, "FIL300") + "]}");

                // The exit code is not checked; only the preserved output matters here.
                run.RunBroker();

                var output = run.Output(run.PreservedFolder);
                Assert.Equal(2, output.Count);
                foreach (string key in new[] { "N_TSK100", "N_FIL300" })
                {
                    Assert.Equal("94", Entry(output, key)["ReturnCode"]);
                    Assert.Equal("Effective Date Not Supported", Entry(output, key)["ReturnMessage"]);
                }
            }
        }

        [Fact]
        public void UnreachableEndPointLeavesTheMarkerAndNoOutput()
        {
            using (BrokerTestRun run = new BrokerTestRun())
            {
                // No stub is started, so nothing listens on the end point.
                run.WriteInput("1", Request(Item(1, "TSK100")));

                Assert.Equal(0, run.RunBroker());

                // The marker is a file named GATEWAYUNREACHABLE placed directly in the input
                // folder.
                Assert.True(File.Exists(run.InputFolder + "GATEWAYUNREACHABLE"));
                // The output file is still written but holds no entries.
                Assert.Empty(run.Output(run.InputFolder));
            }
        }

        [Fact]
        public void NumberedLogsAreShiftedAndTheOldestDropped()
        {
            using (BrokerTestRun run = new BrokerTestRun())
            {
                // App.config keeps LogsToRetain = 10 numbered logs: broker0.log to broker10.log.
                File.WriteAllText(run.LogPath, "current");
                // Creates eleven numbered logs, broker0.log to broker10.log.
                for (int i = 0; i <= 10; i++)
                    File.WriteAllText(Path.Combine(run.Root, "broker" + i + ".log"), "old " + i);

                run.RunBroker();

                // broker.log moves to broker0.log and each brokerN.log to brokerN+1.log; "old 10"
                // in broker10.log is dropped, so no broker11.log appears.
                Assert.Equal("current", File.ReadAllText(Path.Combine(run.Root, "broker0.log")));
                Assert.Equal("old 0", File.ReadAllText(Path.Combine(run.Root, "broker1.log")));
                Assert.Equal("old 9", File.ReadAllText(Path.Combine(run.Root, "broker10.log")));
                Assert.False(File.Exists(Path.Combine(run.Root, "broker11.log")));
                // A fresh broker.log is started for this run.
                Assert.Contains("Log File created", File.ReadAllText(run.LogPath));
            }
        }

        [Fact]
        public void InputFileThatCannotBeDeletedIsPricedOnceAndTheRunEnds()
        {
            using (BrokerTestRun run = new BrokerTestRun())
            {
                run.StartStub();
                run.WriteInput("1", Request(Item(1, "FIL300")));
                string input = Directory.GetFiles(run.InputFolder)[0];
                // The immutable attribute stops even root from deleting the file.
                Process.Start("chattr", "+i \"" + input + "\"").WaitForExit();
                // A broker that keeps finding the undeletable file is killed after 60 s, and the
                // -1 fails the assertion sooner than the default 300 s would.
                run.TimeoutSeconds = 60;
                try
                {
                    Assert.Equal(0, run.RunBroker());
                }
                finally
                {
                    // Done in finally so the attribute is cleared even on failure; otherwise
                    // Dispose could not delete the folder.
                    Process.Start("chattr", "-i \"" + input + "\"").WaitForExit();
                }

                Assert.True(File.Exists(input));
                // Exactly one "Input file found" line shows the file was priced once even though
                // it stayed in place.
                Assert.Single(Regex.Matches(File.ReadAllText(run.LogPath), "Input file found"));
                Assert.Equal("320.00", Entry(run.Output(run.PreservedFolder), "N_FIL300")["ListPrice"]);
            }
        }

        [Fact]
        public void EmptyOrPartlyWrittenOutputFileIsReplacedWithTheNewPrices()
        {
            using (BrokerTestRun run = new BrokerTestRun())
            {
                run.StartStub();
                // An empty file in the input folder and truncated JSON in the preserved folder;
                // both must be overwritten by valid output.
                File.WriteAllText(OutputPath(run.InputFolder), "");
                File.WriteAllText(OutputPath(run.PreservedFolder), "{\"N_TSK100\":{\"ReturnCode\"");
                run.WriteInput("1", Request(Item(1, "FIL300")));

                Assert.Equal(0, run.RunBroker());

                foreach (string folder in new[] { run.InputFolder, run.PreservedFolder })
                    Assert.Equal("320.00", Entry(run.Output(folder), "N_FIL300")["ListPrice"]);
            }
        }

        [Fact]
        public void LogThatCannotBeShiftedStillLetsTheInputBeHandled()
        {
            using (BrokerTestRun run = new BrokerTestRun())
            {
                // A folder under a numbered log's name makes the rename onto it fail.
                File.WriteAllText(Path.Combine(run.Root, "broker2.log"), "old 2");
                Directory.CreateDirectory(Path.Combine(run.Root, "broker3.log"));
                run.WriteInput("1", Request(Item(1, "TSK100")));

                Assert.Equal(0, run.RunBroker());

                // The input is consumed and the end-of-input line logged although moving
                // broker2.log onto the broker3.log folder failed.
                Assert.Empty(Directory.GetFiles(run.InputFolder, InputPrefix + "*"));
                Assert.Contains("No more Input files", File.ReadAllText(run.LogPath));
            }
        }

        [Fact]
        public void FewerThanThreeArgumentsEndTheRunWithNoLog()
        {
            using (BrokerTestRun run = new BrokerTestRun())
            {
                run.WriteInput("1", Request(Item(1, "TSK100")));

                // Only the log path and input folder are passed.
                Assert.Equal(0, run.RunBroker(run.LogPath, run.InputFolder));

                // No log is created and the input file stays untouched, yet the exit code is still
                // 0.
                Assert.False(File.Exists(run.LogPath));
                Assert.Single(Directory.GetFiles(run.InputFolder));
            }
        }
    }

    // The retry paths each wait 30 s before a level, so each stands in a class of its own and
    // xunit runs them side by side.
    public class GatewayTimeoutTests
    {
        [Fact]
        public void BatchOverTheGatewayLimitLeavesTheMarkerAndIsPricedInSets()
        {
            using (BrokerTestRun run = new BrokerTestRun())
            {
                // With --max-items 5 and seven items in one request, the test expects the
                // GATEWAYTIMEOUT marker and yet all seven items priced.
                run.StartStub("--max-items 5");
                run.WriteInput("1", Request(Item(1, "TSK100"), Item(2, "TSK100", "BK"), Item(3, "TSK100", "GR"), Item(4, "TSK100", "W30"),
                    Item(5, "CHR200"), Item(6, "CHR200", "LUM"), Item(7, "FIL300")));

                run.RunBroker();

                Assert.True(File.Exists(run.InputFolder + "GATEWAYTIMEOUT"));
                var output = run.Output(run.InputFolder);
                // Seven entries, one per distinct product and option combination sent.
                Assert.Equal(7, output.Count);
                Assert.Equal("574.00", Entry(output, "N_CHR200LUM")["NetPrice"]);
                Assert.Equal("0", Entry(output, "N_FIL300")["ReturnCode"]);
            }
        }
    }

    public class SingleItemTimeoutTests
    {
        [Fact]
        public void SingleItemThatAlwaysTimesOutGetsTheBrokersReturnCode2()
        {
            using (BrokerTestRun run = new BrokerTestRun())
            {
                // With --max-items 0 the test expects the broker itself to answer the single item,
                // with ReturnCode 2 and its own message.
                run.StartStub("--max-items 0");
                run.WriteInput("1", Request(Item(1, "TSK100", "GR")));

                run.RunBroker();

                var entry = Entry(run.Output(run.PreservedFolder), "N_TSK100GR");
                Assert.Equal("2", entry["ReturnCode"]);
                Assert.Equal("PRODUCT NOT FOUND - TIMED OUT - RESPONSE DECIDED BY BROKER PROCESS", entry["ReturnMessage"]);
            }
        }
    }

    public class SystemBusyTests
    {
        [Fact]
        public void SystemBusyReplyIsRetried()
        {
            using (BrokerTestRun run = new BrokerTestRun())
            {
                // With --busy 1 the test expects both items priced after a retry and no
                // GATEWAYTIMEOUT marker left behind.
                run.StartStub("--busy 1");
                run.WriteInput("1", Request(Item(1, "TSK100", "W30"), Item(2, "FIL300")));

                run.RunBroker();

                var output = run.Output(run.InputFolder);
                Assert.Equal("357.00", Entry(output, "N_TSK100W30")["NetPrice"]);
                Assert.Equal("224.00", Entry(output, "N_FIL300")["NetPrice"]);
                Assert.False(File.Exists(run.InputFolder + "GATEWAYTIMEOUT"));
            }
        }
    }
}
