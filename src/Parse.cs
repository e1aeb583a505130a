/*
 * Turns a JSON list of titles into a SortedList keyed by title, production year and array index,
 * skipping null entries; on any failure the error is shown and whatever was added so far is
 * returned.
 */
using System;
using System.Collections.Generic;
using Newtonsoft.Json;
using Microsoft.VisualBasic;

namespace ObteVio
{

    public class clsParser
    {
        public clsParser()
        {

        }


        public static SortedList<string, TitleEntry> Parse(string Indata)
        {
            var SList = new SortedList<string, TitleEntry>();
            try
            {

                TitlesList Tl = JsonConvert.DeserializeObject<TitlesList>(Indata);

                // We need a key. We use concatenate for simplicity. We want to sort but SortedList on Combobox does not work. We therefore padd the list index
                for (int i = 0; i < Tl.TitleEntries.Length; i++)
                {

                    var TitleEntry = Tl.TitleEntries[i];
                    // For example, entry 3 titled "Alien" from 1979 gets the key "Alien 1979
                    // 0003"; the index keeps keys unique, since Add throws when a key repeats.
                    if (TitleEntry is object)
                        SList.Add(string.Format("{0} {1} {2}", TitleEntry.Title, TitleEntry.ProdYear, i.ToString("0000")), TitleEntry);
                }
            }
            catch (Exception ex)
            {
                clsError.ShowError(ex);
            }

            return SList;
        }

    }

    public class TitlesList
    {
        public TitleEntry[] TitleEntries;
    }

    public class TitleEntry
    {
        public string ProfileID;
        public string Title;
        public string OriginalTitle;
        public string Edition;
        public string Locality;
        public int ProdYear;
        public int RatingAge;
        public string Rating;
        public DateTime ReleaseDate;
        public bool NoMedia;
        /// <summary>
        /// Nullable, so a missing or null value in the JSON stays null, unlike NoMedia, which falls
        /// back to false.
        /// </summary>
        public bool? DVD;
        public bool? HDDVD;
        public bool? BluRay;
        public bool? UltraHD;
 
    }
}
