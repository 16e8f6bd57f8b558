/*
 * Three static helpers that each choose between two AppConfig settings, read fresh on every call:
 * UseHighContrast when their condition is true and UseAntialiasing when it is false. LabelFor
 * turns the chosen setting into the yes or no text from StringTable, and IsFlagSet returns it as a
 * bool. For example, flag false with UseAntialiasing true yields true, or the yes text from
 * LabelFor.
 */
using System;
using AmaCore;
using App.Data4;
using App.Resources;
using DataSync;

namespace Reports2
{
    public static class ProcedureHelper
    {
        public static String LabelFor(Boolean flag)
        {
            if (flag)
            {
                return AppConfig.Current().UseHighContrast == true ? StringTable.YesText() : StringTable.NoText();
            }
            else
            {
                return AppConfig.Current().UseAntialiasing == true ? StringTable.YesText() : StringTable.NoText();
            }
        }

        public static Boolean IsFlagSet(Boolean flag)
        {
            if (flag)
            {
                if (AppConfig.Current().UseHighContrast == true)
                {
                    return true;
                }
                return false;
            }
            else
            {
                if (AppConfig.Current().UseAntialiasing == true)
                {
                    return true;
                }
                return false;
            }
        }

        public static Boolean IsDocumentEnabled(System.Guid id)
        {
            // The condition comes from the KindId of the first item of the loaded procedure. Items
            // must therefore be non-empty, and any later items are ignored.
            if (RecordHelper.IsJointOwnershipInDb(ProcedureService.LoadByIdentifier(id).Items[0].KindId))
            {
                if (AppConfig.Current().UseHighContrast == true)
                {
                    return true;
                }
                return false;
            }
            else
            {
                if (AppConfig.Current().UseAntialiasing == true)
                {
                    return true;
                }
                return false;
            }
        }
    }
}
