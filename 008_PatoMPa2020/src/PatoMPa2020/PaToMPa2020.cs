/*
 * Converts the stress results of chosen FEMAP output sets from Pa to MPa inside a running FEMAP
 * session. The user picks output sets, and each set is then walked vector by vector. Each stress
 * vector's values are read into arrays, scaled by 1.0E-06 and written back to the results
 * database. Sets whose title already ends in " [MPa]" are skipped, and converted sets get that
 * suffix so they are not scaled twice. A closing message reports how many sets were converted.
 */
using System;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace PatoMPa2020
{
    [StandardModule]
    internal sealed class PaToMPa2020
    {
        [STAThread]
        public static void Main()
        {
            // Attaches to a FEMAP session that is already running instead of starting a new one;
            // every later call goes through this model object.
            femap.model model = (femap.model)Interaction.GetObject(null, "femap.model");
            femap.Set setVectors = model.feSet;
            femap.Set setSelectedOutputSets = model.feSet;
            femap.Results femapResultsDB = model.feResults;
            // Select returns a zReturnCode as an int, so the check below for 2 is FE_CANCEL,
            // meaning the user closed the dialog.
            int resultOption = (int)setSelectedOutputSets.Select(femap.zDataType.FT_OUT_CASE, true,
                "Select Output Set(s) To Convert From Pa to MPa");
            
            if (resultOption == 2)
            {
                model.feAppMessage(femap.zMessageColor.FCM_HIGHLIGHT, "Output Set Selection Cancelled. Program Stopped.");
                ProjectData.EndApp();
            }
            
            // Rewinds the set's iterator so that the first Next call in the loop returns the first
            // selected ID.
            setSelectedOutputSets.Reset();
            femap.OutputSet outputSet = model.feOutputSet;
            const string suffix = " [MPa]";
            int countCompleted = 0;     
            resultOption = (int)model.feAppMessage(femap.zMessageColor.FCM_HIGHLIGHT, "Running Program, Please Wait...");
            int countActive = setSelectedOutputSets.Count();
            for (int i = 1; i <= countActive; i++)
            {
                long indexOS = setSelectedOutputSets.Next();
                outputSet.Get((int)indexOS);
                outputSet.Active = (int)indexOS;
                string title = outputSet.title;
                // Binary comparison, so case matters: "Load 1 [MPa]" is skipped, but "Load 1
                // [mpa]" would be scaled.
                if (Operators.CompareString(Strings.Right(title, Strings.Len(suffix)), suffix,
                        false) == 0)
                {
                    resultOption = (int)model.feAppMessage(femap.zMessageColor.FCM_HIGHLIGHT,
                        "Output Set " + Conversion.Str(indexOS) + " Was Skipped: Already Has" + suffix + " Suffix.");
                }
                else
                {
                    model.feAppMessage(femap.zMessageColor.FCM_HIGHLIGHT, "Working on Output Set " + Conversions.ToString(indexOS) + "...");
                    // Fills setVectors, by its ID, with the IDs of every vector stored in this
                    // output set; the set is refilled for each output set.
                    resultOption = (int)femapResultsDB.VectorsV2((int)indexOS, setVectors.ID, true);
                    setVectors.Reset();
                    long countVectors = setVectors.Count();
                    for (int j = 1; j <= countVectors; j++)
                    {
                        long indexVector = setVectors.Next();
                        // Clears the columns left from the previous vector so that Populate,
                        // GetColumn and SetColumn work only on the column added below.
                        femapResultsDB.clear();
                        int getDataType = 0;
                        resultOption = (int)femapResultsDB.VectorInfoV2((int)indexOS, (int)indexVector, out var _,
                            out femap.zOutputType outputType, out var _, out var _,
                            out getDataType);
                        // Only stress vectors are scaled; displacement, force, strain, temperature
                        // and other types keep their values.
                        if (outputType == femap.zOutputType.FOT_STRESS)
                        {
                            object getColumn = null;
                            resultOption = (int)femapResultsDB.AddColumnV2((int)indexOS, (int)indexVector, false,
                                out getDataType, out getColumn);
                            resultOption = (int)femapResultsDB.Populate();
                            object getColumnIDs = null;
                            object getColumnValues = null;
                            // getColumn holds the indices of the added columns, and its first
                            // entry names the single column added for this vector.
                            resultOption = (int)femapResultsDB.GetColumn(Conversions.ToInteger(NewLateBinding.LateIndexGet(getColumn, new object[]{0}, null)),
                                out getColumnIDs, out getColumnValues);
                            int numberOfRows = femapResultsDB.NumberOfRows();
                            // The row counter k starts at 1, but the values array is zero-based,
                            // hence k - 1. With the 1.0E-06 factor, a row of 2.5E8 Pa becomes 250
                            // MPa.
                            for (int k = 1; k <= numberOfRows; k++)
                                NewLateBinding.LateIndexSet(getColumnValues, new[]{k - 1, Operators.MultiplyObject(NewLateBinding.LateIndexGet(getColumnValues, new object[]{k - 1}, null), 1.0E-06)}, null);
                            femapResultsDB.SetColumn(Conversions.ToInteger(NewLateBinding.LateIndexGet(getColumn, new object[]{0}, null)), femapResultsDB.NumberOfRows(),
                                getColumnIDs, getColumnValues);
                            // Writes the scaled column back to the results database before the
                            // next vector clears it.
                            femapResultsDB.Save();
                        }
                    }

                    outputSet.Active = (int)indexOS;
                    // The suffix is added only after every vector of the set is done, and it is
                    // what makes a later run skip this set.
                    outputSet.title = outputSet.title + suffix;
                    outputSet.Put((int)indexOS);
                    countCompleted++;
                    model.feAppMessage(femap.zMessageColor.FCM_HIGHLIGHT, "Finished Modifying Output Set " + Conversions.ToString(indexOS));
                }
            }
            
            string plural;
            string plural2;
            // Gives the right grammar, for example "1 Output Set has been" but "0 Output Sets have
            // been" or "3 Output Sets have been".
            if (countCompleted == 1)
            {
                plural = "";
                plural2 = "has";
            }
            else
            {
                plural = "s";
                plural2 = "have";
            }

            resultOption = (int)model.feAppMessage(femap.zMessageColor.FCM_HIGHLIGHT, "Program Finished: " + Conversions.ToString(countCompleted) + " Output Set" + plural + " " + plural2 + " been converted from Pa to MPa.");
            // Redraws the views so that plots reflect the rescaled results.
            model.feViewRegenerate(0);
        }
    }
}
