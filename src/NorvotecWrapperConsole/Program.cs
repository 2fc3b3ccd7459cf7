/*
 * Console entry point that takes a JSON payload on the command line, runs a price or performance
 * calculation on H2.PlateHeatExchanger and prints the enriched JSON to standard output. Main picks
 * pricing only when the function name is exactly "Get_Price"; any other value runs the performance
 * path. Both handlers deserialize the request, copy its fields into a double array starting at
 * index 1, call the exchanger with ref arrays, copy results from fixed indices back into the same
 * object and print it.
 */
using NorvotecWrapperConsole.Json;
using NorvotecWrapperConsole.Tools;
using Newtonsoft.Json;
using Plossum.CommandLine;
using System;

namespace NorvotecWrapperConsole
{
    internal class Program
    {
        /// <summary>
        /// The arrays are sized 15 and 30 so that indices 1..14 and Results[21..29] fit; Results
        /// must have at least 30 slots for the reads below.
        /// </summary>
        private static void getPrice(String jsonstr, String NorvotecType)
        {
            // If the JSON text is the literal null, request is null and the first field access
            // throws; absent properties simply stay 0.
            NorvotecCalculation request = JsonConvert.DeserializeObject<NorvotecCalculation>(jsonstr);
            H2.PlateHeatExchanger h2 = new H2.PlateHeatExchanger();
            // Index 0 is never written, so the exchanger receives 0 there.
            double[] Parameters = new double[15];
            double[] Results = new double[30];

            Parameters[1] = request.MaterialCode; //kod materialu
            Parameters[2] = request.SealingCode; //kod tesneni
            Parameters[3] = request.ProfileType; //kod profilu
            Parameters[4] = request.TotalWidth; //celkova sirka
            Parameters[5] = request.BypassWidth; //sirka obtoku
            Parameters[6] = request.BypassType; //typ obtoku
            Parameters[7] = request.DamperWidth; //sirka ventilu ke sroubovani
            Parameters[8] = request.DamperType; //typ ventilu
            Parameters[9] = request.DamperShaftCode; //typ hrideli
            Parameters[10] = request.Steps; //posun v modulovei sirce
            Parameters[11] = request.PaintedFramework; //nateruy ramecek
            Parameters[12] = request.TightnessTest; //test tesnosti
            Parameters[13] = request.ClosedPlates; //tesne pleskovane
            Parameters[14] = request.Discount; //doplnkova sleva

            string productCode = null;
            // Both arrays and both strings are passed by ref, and the prices are read back out of
            // the same Results array after the call.
            h2.Get_Price(ref Parameters, ref Results, ref NorvotecType, ref productCode);

            // Unlike getPerformance, these values are copied without rounding.
            request.PriceHEX = Results[21]; 
            request.PriceBypass = Results[22];
            request.DamperPrice = Results[23];
            request.NetPriceHEX = Results[24];
            request.NetBypassPrice = Results[25];
            request.NetDamperPrice = Results[26];
            request.Bypass_Width = Results[27];
            request.NumberofModules = Results[28];
            request.HexTotalWeight = Results[29];

            string jsonStrOut = JsonConvert.SerializeObject(request);

            Console.WriteLine(jsonStrOut);
        }

        /// <summary>
        /// The arrays are sized 21 and 51; the highest indices used are Parameters[15] and
        /// Results[44].
        /// </summary>
        private static void getPerformance(String jsonstr, String NorvotecType)
        {
            NorvotecPerformance request = JsonConvert.DeserializeObject<NorvotecPerformance>(jsonstr);
            H2.PlateHeatExchanger h2 = new H2.PlateHeatExchanger();
            double[] Parameters = new double[21];
            double[] Results = new double[51];

            Parameters[1] = request.WarmInletFlow;
            Parameters[2] = request.WarmPressureIn;
            Parameters[3] = request.WarmInletTemp;
            Parameters[4] = request.WarmMoistIn;
            Parameters[5] = request.ColdInletFlow;
            Parameters[6] = request.ColdPressureIn;
            Parameters[7] = request.ColdInletTemp;
            Parameters[8] = request.ColdMoistIn;
            Parameters[9] = request.WidthTotal;
            Parameters[10] = request.Step;
            Parameters[11] = request.BypassCode;
            Parameters[13] = request.PressureInlet;
            Parameters[14] = request.DiffPressure;
            Parameters[15] = request.FlowShape;
            // Results[0] also receives the error code read at the end of this method.
            h2.CrossH2(ref Parameters, request.SizeHEX, request.ChannelHEX, ref Results); // H2 heat exchanger
            request.WarmOutletFlow = Math.Round(Results[21], 1);
            // Two whole-number values joined by "/"; with to-even rounding, 152.5 and 12.4 give
            // "152/12".
            request.WarmPressureOut = Math.Round(Results[22]) + "/" + Math.Round(Results[43]);
            request.WarmOutletTemp = Math.Round(Results[23], 2);
            request.WarmMoistOut = Math.Round(Results[24], 1);
            // Efficiency fractions are scaled by 100 to percent before rounding, so 0.9 becomes
            // 90.
            request.WarmEfficiency = Math.Round((Results[32] * 100), 2);
            request.WarmDryEfficiency = Math.Round((Results[41] * 100), 2);
            // The order is Results[39] then Results[37]; the cold side below uses 40 then 38 the
            // same way.
            request.WarmAirVelocity = Convert.ToString(Math.Round(Results[39], 2)) + "/" + Convert.ToString(Math.Round(Results[37], 2));

            request.ColdOutletFlow = Math.Round(Results[25], 1);
            request.ColdPressureOut = Convert.ToString(Math.Round(Results[26])) + "/" + Convert.ToString(Math.Round(Results[44]));
            request.ColdOutletTemp = Math.Round(Results[27], 2);
            request.ColdMoistOut = Math.Round(Results[28], 2);
            request.ColdEfficiency = Math.Round((Results[33] * 100), 2);
            request.ColdEfficiencyDry = Math.Round((Results[42] * 100), 2);
            request.ColdAirVelocity = Convert.ToString(Math.Round(Results[40], 2)) + "/" + Convert.ToString(Math.Round(Results[38], 2));

            request.Power = Math.Round(Results[29], 1);
            request.Condensate = Math.Round(Results[31], 1);
            request.CondTemp = Math.Round(Results[34], 1);
            request.BypassWidth = Math.Round(Results[35], 1);
            request.Weight = Math.Round(Results[36], 1);
            // The rest of Results is copied and printed even when this code is non-zero, so
            // callers must check ErrorCode themselves.
            request.ErrorCode = Math.Round(Results[0], 1);

            string jsonStrOut = JsonConvert.SerializeObject(request);

            Console.WriteLine(jsonStrOut);
        }

        private static int Main()
        {
            // Help is checked before HasErrors, so --help prints plain usage and returns 0 even
            // when required options are missing.
            var options = new Options();
            var parser = new CommandLineParser(options);
            parser.Parse();

            if (options.Help)
            {
                Console.WriteLine(parser.UsageInfo.ToString(78, false));

                return 0;
            }

            if (parser.HasErrors)
            {
                // The second argument adds the parse errors to the usage text, and the exit code
                // becomes -1.
                Console.WriteLine(parser.UsageInfo.ToString(78, true));

                return -1;
            }

            // This is an ordinal, case-sensitive match, so "get_price" or a missing name falls
            // through to the performance path.
            if (options.FunctionName == "Get_Price")
            {
                getPrice(options.Json, options.NorvotecType);
            }
            else
            {
                getPerformance(options.Json, options.NorvotecType);
            }
            
            // Returns 0 whenever a handler finishes; exceptions thrown inside the handlers leave
            // Main unhandled.
            return 0;
        }
    }
}
