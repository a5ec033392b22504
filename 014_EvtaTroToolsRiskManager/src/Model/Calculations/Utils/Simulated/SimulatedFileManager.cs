/*
 * Loads and saves a fixed set of simulated positions in a quoted, comma-separated text file, both
 * inside an en-US LocalizedAccessHelper. Reading creates a missing folder and file, fills the
 * slots line by line and resolves each product to a symbol. On failure it logs, returns empty
 * slots and disables writing. Order numbers are stored one higher than held in memory, and reading
 * undoes this.
 */
using System;
using System.Collections.Generic;
using System.IO;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.Services.Logging;
using EvtaTro.Tools.Common.Utils;
using EvtaTro.Tools.RiskManager.Model.Data.Positions;

namespace EvtaTro.Tools.RiskManager.Model.Calculations.Utils.Simulated
{
    public class SimulatedFileManager
    {
        /// <summary>
        /// Reading always returns exactly this many positions; a file with more lines fails the
        /// read.
        /// </summary>
        private const int POSITIONS_NUMBER = 50;
        /// <summary>
        /// The read loop runs from 0 to this value inclusive, so it consumes eight fields per line,
        /// matching the eight written. Each index is cast to SimulatedField, so the file's column
        /// order has to match those enum values.
        /// </summary>
        const int SIMULATED_COLUMNS_NUMBER = 7;
        private const string FILE_CULTURE = "en-US";
        
        private readonly string m_SimulatedFile;
        private bool m_CanWriteSimulated;
        private readonly IList<SymbolData> m_Symbols;

        public SimulatedFileManager(string fileName, IList<SymbolData> symbols)
        {
            m_SimulatedFile = fileName;
            m_Symbols = symbols;
        }

        #region Public

        public int NumberOfPositions
        {
            get { return POSITIONS_NUMBER; }
        }

        public Position[] ReadPositions()
        {
            using (new LocalizedAccessHelper(FILE_CULTURE))
            {
                return ReadPositionsCore();
            }
        }

        public void WritePositions(Position[] positions)
        {
            using (new LocalizedAccessHelper(FILE_CULTURE))
            {
                WritePositionsCore(positions);
            }
        }

        private void WritePositionsCore(Position[] positions)
        {
            // Writing is enabled only after a read that did not fail, so an unread or unreadable
            // file is never overwritten.
            if (!m_CanWriteSimulated) return;

            using (var fs = new FileStream(m_SimulatedFile, FileMode.Create, FileAccess.Write))
            using (var sw = new StreamWriter(fs))
            {
                // OrderNumber is written plus one and padded to four digits; strike and filled
                // price are written with four decimals. Example: OrderNumber 4 and Strike 1.25 are
                // written as "0005" and "1.2500"; reading then parses 5 and subtracts one to get 4
                // again.
                for (var i = 0; i < positions.Length; i++)
                {
                    var line = string.Format("\"{0}\",\"{1}\",\"{2}\",\"{3}\",\"{4}\",\"{5}\",\"{6}\",\"{7}\"",
                        string.Format("{0:0000}", positions[i].OrderNumber + 1),
                        positions[i].Product,
                        positions[i].Tenor,
                        positions[i].BuySell,
                        positions[i].PosType,
                        string.Format("{0:0.0000}", positions[i].Strike),
                        string.Format("{0:0000}", positions[i].Qty),
                        string.Format("{0:0.0000}", positions[i].FilledPrice)
                        );

                    sw.WriteLine(line);
                }
            }
        }


        private Position[] ReadPositionsCore()
        {
            // Set before the attempt; only the catch clears it, so a failed read blocks later
            // writes.
            m_CanWriteSimulated = true;

            if (NeedCreateSimulatedDirectory())
                CreateSimulatedDirectory();

            // An empty file is created so the open below succeeds; reading it yields only empty
            // slots.
            if (!File.Exists(m_SimulatedFile))
                File.Create(m_SimulatedFile).Dispose();

            try
            {
                using (var fs = new FileStream(m_SimulatedFile, FileMode.Open, FileAccess.Read))
                using (var sr = new StreamReader(fs))
                {
                    return FillPositionsFromFile(sr);
                }
            }
            catch (Exception ex)
            {
                LoggingService.Instance.Log(string.Format("Simulated file {0} can not be read: {1}", m_SimulatedFile, ex.Message));
                m_CanWriteSimulated = false;
                return CreateEmptyPositions();
            }
        }

        private Position[] FillPositionsFromFile(StreamReader sr)
        {
            // Slots are pre-filled, so lines missing from the file leave empty positions, and line
            // n fills slot n. A line with fewer than eight fields, or a fifty-first line, throws,
            // and ReadPositionsCore catches it.
            var newPositions = CreateEmptyPositions();

            var index = 0;

            while (!sr.EndOfStream)
            {
                var wrap = new PositionWrapper(PositionFactory.CreateSimulatedPosition(index));

                var parts = SplitIntoFields(sr.ReadLine());

                for (var i = 0; i <= SIMULATED_COLUMNS_NUMBER; i++)
                {
                    wrap[(SimulatedField)i] = parts[i];
                }

                // The file holds neither the exchange rate nor the contract size, so both are set
                // to the same fixed value after the columns are applied.
                wrap[SimulatedField.OpeningExchRate] = 999.99;
                wrap[SimulatedField.ContractSize] = 999.99;

                var product = wrap.Position.Product;
                // The product text is matched against the symbol captions; with no match, the
                // symbol at index 0 is used.
                var symbol = m_Symbols[GetSymbolIndex(product)].Symbol;
                wrap[SimulatedField.Symbol] = symbol;

                // Undoes the plus-one applied when writing.
                wrap.Position.OrderNumber--;

                newPositions[index] = wrap.Position;

                index++;
            }
            return newPositions;
        }

        /// <summary>
        /// A plain comma split followed by stripping quotes from each end, so a comma inside a
        /// quoted value splits it into two fields.
        /// </summary>
        private string[] SplitIntoFields(string line)
        {
            var stringArray = line.Split(
                new[] 
                { 
                    ',',
                }
            );

            for (var i = 0; i < stringArray.Length; i++)
            {
                stringArray[i] = stringArray[i].Trim('"');
            }

            return stringArray;
        }

        private Position[] CreateEmptyPositions()
        {
            var newPositions = new Position[POSITIONS_NUMBER];

            for (var i = 0; i < POSITIONS_NUMBER; i++)
            {
                newPositions[i] = PositionFactory.CreateSimulatedPosition(i);
            }

            return newPositions;
        }

        /// <summary>
        /// The search starts at 1, leaving entry 0 as the fallback returned when nothing matches;
        /// an exception while scanning is logged and also yields 0.
        /// </summary>
        private int GetSymbolIndex(string longSymbol)
        {
            var index = 0;
            try
            {
                for (var i = 1; i < m_Symbols.Count; i++)
                    if (longSymbol == m_Symbols[i].Caption)
                    {
                        index = i;
                        break;
                    }
            }
            catch (Exception e)
            {
                LoggingService.Instance.Log(e.ToString());
            }

            return index;
        }

        private bool NeedCreateSimulatedDirectory()
        {
            return !new FileInfo(m_SimulatedFile).Directory.Exists;
        }

        private void CreateSimulatedDirectory()
        {
            new FileInfo(m_SimulatedFile).Directory.Create();
        }
        #endregion
    }
}
