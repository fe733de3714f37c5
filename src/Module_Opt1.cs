/*
 * Turns invoice data into sales VAT register entries through the CDN COM objects, reached by late
 * binding, and reports progress to a status log, a status tree and the form's status label.
 * Zapisz_PLIK_LANRITRO calls Wylogowanie, starts a new application object and logs in
 * automatically. It then runs Dodaj_Vat_LANRITRO over the rows in _DataTable and, when receipt
 * grouping is checked, Dodaj_VatPA_LANRITRO, and logs out at the end. Dodaj_Vat_LANRITRO saves one
 * entry per row, finding the contractor by NIP or creating one, while Dodaj_VatPA_LANRITRO sums
 * rows without a NIP by VAT rate into one month-end entry. Dodaj_Vat does the per-record work from
 * the positional lists in tbl_Faktury and logs out itself. Each routine opens its sessions from
 * Module_LogowanieAutomatyczne.JK_OPT_Login into the shared JK_OPT_Sesja, so JK_OPT_Login must be
 * set up before any of them runs.
 */
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.Data;

namespace JK_ImportVAT_LANRITRO
{
    [StandardModule]
    internal sealed class Module_OPT1
    {
        public static object Podmioty;
        public static bool GenerujDokumenty_BLAD = false;
        public static JK_Bibliotekax_4.JK_Progress JK_Progres = new JK_Bibliotekax_4.JK_Progress();
        /// <summary>
        /// Rows loaded from the file for Dodaj_Vat_LANRITRO and Dodaj_VatPA_LANRITRO. Columns are
        /// read by name (c_nip, biz_name, net_value, vat_value, vat_rate, issue_date,
        /// invoice_number and others).
        /// </summary>
        public static DataTable _DataTable = new DataTable();
        public static bool _load = true;
        /// <summary>
        /// Compared with the cleaned NIP of each record in Dodaj_Vat. On a match the lookup among
        /// existing contractors is skipped, and a contractor is built from the record's own data.
        /// </summary>
        public static string _Nip_Nieokreslony = "";
        /// <summary>
        /// Input for Dodaj_Vat. Each element is itself an ArrayList of positional items: the NIP at
        /// 0, the name at 1, the document number at 5, the date at 6, net/VAT pairs from 7, the
        /// street at 18, the postal code at 20 and the city at 21.
        /// </summary>
        public static System.Collections.ArrayList tbl_Faktury = new System.Collections.ArrayList();
        /// <summary>
        /// Used only in Dodaj_Vat's opening count message. The loop itself walks every element of
        /// tbl_Faktury, whatever this number says.
        /// </summary>
        public static int liczba_faktur = 0;
        /// <summary>
        /// When true, Dodaj_Vat stops after its tenth record. The LANRITRO routines read
        /// Module_JK_Licencja._Czy_Wersja_Demo instead, and use it to add demo notes to their
        /// messages.
        /// </summary>
        public static bool demo = true;

        /// <summary>
        /// Runs one full import of _DataTable. Wylogowanie comes first and JK_OPT_Application is
        /// then replaced with a new object, so each run starts from its own login. If the automatic
        /// login returns false, nothing is imported, no logout follows and Button_Zapisz stays
        /// enabled.
        /// </summary>
        public static void Zapisz_PLIK_LANRITRO()
        {
            JK_Bibliotekax_4.JK_Module_Optima.Wylogowanie();
            Module_LogowanieAutomatyczne.JK_OPT_Application = new CDNBase.ApplicationClass();
            // Zaloguj automatycznie
            if (Module_LogowanieAutomatyczne.JK_CDN_LogowanieAutomatyczne("KB;KP", JK_ImportVAT_LANRITRO.My.MyProject.Forms.Form1.ComboBox_Bazy_Wielofirmowosc))
            {
                int licznik;
                licznik = 0;
                // licznik is passed by value, so this call's count does not reach the receipts
                // step. Dodaj_VatPA_LANRITRO numbers its rows from zero.
                Dodaj_Vat_LANRITRO(licznik);
                // Receipts without a NIP are summed into one entry only when grouping is on.
                // Without grouping, Dodaj_Vat_LANRITRO has already taken every row, and nothing
                // else is needed.
                if (JK_ImportVAT_LANRITRO.My.MyProject.Forms.Form1.CheckBox_GrupujParagon.Checked)
                {
                    Dodaj_VatPA_LANRITRO(ref licznik);
                }
                // This logout ends the login that both LANRITRO routines worked in. Neither of
                // them logs out by itself, so it must stay after the last of the two calls.
                JK_Bibliotekax_4.JK_Module_Optima.Wylogowanie();
                // The button is disabled after any run that got past the login, even when single
                // entries failed. Those failures show only in the status log and tree.
                JK_ImportVAT_LANRITRO.My.MyProject.Forms.Form1.Button_Zapisz.Enabled = false;
            }
        }

        /// <summary>
        /// Saves one sales VAT entry per record in tbl_Faktury, each built in a new session, with
        /// up to three net/VAT elements taken from items 7 to 12. A failing record is reported and
        /// the loop goes on with the next one. With demo set the loop stops after ten records, and
        /// once records exist it logs out at the end.
        /// </summary>
        public static void Dodaj_Vat()
        {
            // Processes the positional records in tbl_Faktury. The LANRITRO routines below work
            // from _DataTable instead.
            int licznik = 0;
            // With no records nothing is logged and no logout happens; only the status label is
            // reset at the end.
            if (tbl_Faktury.Count > 0)
            {
                // The count shown is liczba_faktur, not tbl_Faktury.Count, so it is only as right
                // as whoever set it.
                JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("Liczba dokumentów do przeniesienia: " + Conversions.ToString(liczba_faktur), false);
                // This is only the up-front note; the actual cap is the check at the bottom of the
                // loop.
                if (demo)
                    JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#CWersja DEMO przenosi max 10 dokumentów.", false);
                // Each element is cast to ArrayList by the foreach outside the try below, so an
                // element of another type throws out of the whole method rather than being
                // reported as one bad record.
                foreach (System.Collections.ArrayList DaneFaktury in tbl_Faktury)
                {
                    // The checked block makes an int overflow throw instead of wrapping; licznik
                    // feeds only the demo cap at the end of each pass.
                    licznik = checked(licznik + 1);
                    // Items 0, 1 and 5 (NIP, name, document number) are trimmed for display only;
                    // the entry below cleans them again in its own way.
                    JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("Generuję zapisy vat dla kontrahenta: " + DaneFaktury[0].ToString().Trim() + "\r\n" + DaneFaktury[1].ToString().Trim() + "\r\nDokument: " + DaneFaktury[5].ToString().Trim(), false);
                    // The label shows the NIP and document number, while the log line above also
                    // carries the name.
                    JK_ImportVAT_LANRITRO.My.MyProject.Forms.Form1.TSL_Status.Text = "Generuję zapisy dla: " + DaneFaktury[0].ToString().Trim() + "\r\nDokument: " + DaneFaktury[5].ToString().Trim();
                    // DoEvents lets the form repaint the new log line and label before this
                    // record's slow CDN calls start.
                    JK_ImportVAT_LANRITRO.My.MyProject.Application.DoEvents();
                    // Everything thrown in this block ends in the catch at the bottom, including
                    // the rethrows from amount parsing, so one bad record is reported and the next
                    // one is tried.
                    try
                    {
                        // tworzenie sesji
                        Module_LogowanieAutomatyczne.JK_OPT_Sesja = NewLateBinding.LateGet(Module_LogowanieAutomatyczne.JK_OPT_Login, null, "CreateSession", new object[0], null, null, null);
                        // tworzenie zapisu VAT
                        CDNRVAT.VAT VAT = (CDNRVAT.VAT)NewLateBinding.LateGet(NewLateBinding.LateGet(Module_LogowanieAutomatyczne.JK_OPT_Sesja, null, "CreateObject", new object[] { "CDN.RejestryVat" }, null, null, null), null, "AddNew", new object[0], null, null, null);
                        // True for every file type except "CSV". The flag is passed on to
                        // JK_OPT_Dodaj_KNT_dla_VAT when a contractor has to be created.
                        bool OznaczacKasowo = JK_ImportVAT_LANRITRO.My.MyProject.Forms.Form1.pom_TYP_PLIKU != "CSV";
                        // Concatenating with an empty string turns a null item into "" before
                        // ToString. Items 18, 20 and 21 are read without a count check, so a
                        // record needs at least 22 items; a shorter one throws into the catch at
                        // the bottom.
                        string PodPostalCode = Operators.ConcatenateObject(DaneFaktury[20], "").ToString();
                        string PodCity = Operators.ConcatenateObject(DaneFaktury[21], "").ToString();
                        string PodUlica = Operators.ConcatenateObject(DaneFaktury[18], "").ToString();
                        string PodAdres = PodUlica.Trim();
                        // Spaces and dashes are removed, e.g. "12-34 56" becomes "123456". The
                        // comparison and the lookup below apply the same cleaning to item 0.
                        string PodNIP = DaneFaktury[0].ToString().Replace(" ", "").Replace("-", "").Trim();
                        object PodNazwa = Operators.ConcatenateObject(DaneFaktury[1], "").ToString();

                        // dodanie kontrahenta
                        CDNHeal.Kontrahent RVATPodmiot;
                        // Only a NIP that differs from _Nip_Nieokreslony is searched among
                        // existing contractors.
                        if (!string.Equals(_Nip_Nieokreslony, DaneFaktury[0].ToString().Replace(" ", "").Replace("-", "").Trim()))
                        {
                            try
                            {
                                // Single quotes are doubled so a quote in the NIP stays inside the
                                // Knt_Nip string literal of the filter.
                                RVATPodmiot = (CDNHeal.Kontrahent)NewLateBinding.LateGet(NewLateBinding.LateGet(Module_LogowanieAutomatyczne.JK_OPT_Sesja, null, "CreateObject", new object[] { "CDN.Kontrahenci" }, null, null, null), null, "Item", new object[1]
                                {
                                    "Knt_Nip='" + DaneFaktury[0].ToString().Replace(" ", "").Replace("-", "").Trim().Replace("'", "''") + "'"
                                }, null, null, null);
                            }
                            catch (Exception ex)
                            {
                                // Reached when the lookup by NIP throws. The contractor is then
                                // made from the record, with the cleaned NIP passed twice and the
                                // fixed strings "telefon", "email" and "Polska".
                                RVATPodmiot = (CDNHeal.Kontrahent)JK_Bibliotekax_4.JK_Module_Optima.JK_OPT_Dodaj_KNT_dla_VAT(Module_LogowanieAutomatyczne.JK_OPT_Login, Module_LogowanieAutomatyczne.JK_OPT_Sesja, false, OznaczacKasowo, PodAdres, PodNIP, PodNIP, Conversions.ToString(PodNazwa), PodPostalCode, PodCity, PodUlica, "telefon", "email", "Polska");
                            }
                        }
                        else
                        {
                            // With a NIP equal to _Nip_Nieokreslony, the contractor is always
                            // created here, with the same arguments as in the catch above.
                            RVATPodmiot = (CDNHeal.Kontrahent)JK_Bibliotekax_4.JK_Module_Optima.JK_OPT_Dodaj_KNT_dla_VAT(Module_LogowanieAutomatyczne.JK_OPT_Login, Module_LogowanieAutomatyczne.JK_OPT_Sesja, false, OznaczacKasowo, PodAdres, PodNIP, PodNIP, Conversions.ToString(PodNazwa), PodPostalCode, PodCity, PodUlica, "telefon", "email", "Polska");
                        }

                        // dodanie podmiotu do zapisu VAT
                        ((CDNRVAT.IVAT)VAT).Podmiot = (CDNHeal.IPodmiot)RVATPodmiot;
                        ((CDNRVAT.IVAT)VAT).NipE = RVATPodmiot.NipE;
                        {
                            var withBlock = (CDNRVAT.IVAT)VAT;
                            withBlock.JPK_FA = 1;
                            withBlock.Dokument = DaneFaktury[5].ToString().Trim();
                            withBlock.Typ = 2;
                            withBlock.Rejestr = "Sprzedaż";
                            // Item 6 fills the record, operation and issue dates alike.
                            // Conversions.ToDate parses it with the current culture, and text that
                            // does not parse throws into the outer catch.
                            withBlock.DataZap = Conversions.ToDate(DaneFaktury[6].ToString().Trim());
                            withBlock.DataOpe = Conversions.ToDate(DaneFaktury[6].ToString().Trim());
                            withBlock.DataWys = Conversions.ToDate(DaneFaktury[6].ToString().Trim());

                            // przelew
                            // opcjonalnie mozemy podac forme platnosci wyszukana po jej nazwie
                            withBlock.FormaPlatnosci = (OP_KASBOLib.FormaPlatnosci)NewLateBinding.LateGet(NewLateBinding.LateGet(Module_LogowanieAutomatyczne.JK_OPT_Sesja, null, "CreateObject", new object[] { "CDN.FormyPlatnosci" }, null, null, null), null, "Item", new object[] { "FPl_Nazwa='przelew'" }, null, null, null);


                            // A failure while parsing a pair is handed on to the outer catch, which
                            // reports it, and the entry is not saved with an amount missing.
                            try
                            {
                                // Dots become commas before parsing, so "123.45" is read as
                                // "123,45". A pair whose net amount is zero adds no element at
                                // all.
                                if (Conversions.ToDouble(DaneFaktury[7].ToString().Replace(".", ",")) != 0d)
                                {
                                    // AddNew is called only after the net amount is known to be
                                    // non-zero, so the entry never gets an empty element from this
                                    // pair.
                                    var eVATElement = (CDNRVAT.VATElement)withBlock.Elementy.AddNew(System.Reflection.Missing.Value);
                                    if (Conversions.ToDouble(DaneFaktury[8].ToString().Replace(".", ",")) != 0d)
                                    {
                                        // The rate is worked out from the amounts, not read from
                                        // the record: VAT 23 on net 100 gives 23 * 100 / 100 = 23,
                                        // and VAT 40 on net 800 gives 5. The result is rounded to
                                        // a whole percent with halves away from zero, so VAT 6.5
                                        // on net 100 gives 7. The net was checked to be non-zero
                                        // just above, so the division is defined.
                                        eVATElement.Stawka = Math.Round(Conversions.ToDouble(DaneFaktury[8].ToString().Replace(".", ",")) * 100d / Conversions.ToDouble(DaneFaktury[7].ToString().Replace(".", ",")), 0, MidpointRounding.AwayFromZero); // stawka 0.23 zastapiona przez 23
                                        eVATElement.Flaga = 2;
                                    }
                                    else
                                    {
                                        // Zero VAT on a non-zero net is stored as rate 0.
                                        eVATElement.Stawka = 0.0;
                                        eVATElement.Flaga = 2;
                                    }

                                    eVATElement.Odliczenia = 1;
                                    // Netto and VAT are filled from the same comma-converted text,
                                    // but as decimals, so they keep the exact amounts while only
                                    // the rate went through double.
                                    eVATElement.Netto = Conversions.ToDecimal(DaneFaktury[7].ToString().Replace(".", ","));
                                    eVATElement.VAT = Conversions.ToDecimal(DaneFaktury[8].ToString().Replace(".", ","));
                                    // A negative net in any pair marks the whole entry as a
                                    // correction. Nothing sets Korekta back for later pairs.
                                    if (eVATElement.Netto < 0M)
                                        withBlock.Korekta = 1;
                                }
                            }
                            catch (Exception ex)
                            {
                                throw;
                            }

                            // The second net/VAT pair (items 9 and 10) is read when the record
                            // holds item 10.
                            if (DaneFaktury.Count > 10)
                            {
                                // A second pair that fails to parse is also rethrown, so the entry
                                // is dropped even when the first pair was fine.
                                try
                                {
                                    // The rules are the same as for the first pair: a zero net
                                    // skips the element, zero VAT gives rate 0, and otherwise the
                                    // rate comes from VAT * 100 / net.
                                    if (Conversions.ToDouble(DaneFaktury[9].ToString().Replace(".", ",")) != 0d)
                                    {
                                        var eVATElement = (CDNRVAT.VATElement)withBlock.Elementy.AddNew(System.Reflection.Missing.Value);
                                        // wartosc vat np. 40 dla 5%
                                        if (Conversions.ToDouble(DaneFaktury[10].ToString().Replace(".", ",")) != 0d)
                                        {
                                            // A correction keeps a positive rate because both
                                            // signs cancel: VAT -40 on net -800 gives 5.
                                            eVATElement.Stawka = Math.Round(Conversions.ToDouble(DaneFaktury[10].ToString().Replace(".", ",")) * 100d / Conversions.ToDouble(DaneFaktury[9].ToString().Replace(".", ",")), 0, MidpointRounding.AwayFromZero); // stawka 0.05 zastapiona przez 5
                                            eVATElement.Flaga = 2;
                                        }
                                        else
                                        {
                                            eVATElement.Stawka = 0.0;
                                            eVATElement.Flaga = 2;
                                        }

                                        eVATElement.Odliczenia = 1;
                                        eVATElement.Netto = Conversions.ToDecimal(DaneFaktury[9].ToString().Replace(".", ","));
                                        eVATElement.VAT = Conversions.ToDecimal(DaneFaktury[10].ToString().Replace(".", ","));
                                        if (eVATElement.Netto < 0M)
                                            withBlock.Korekta = 1;
                                    }
                                }
                                catch (Exception ex)
                                {
                                    throw;
                                }
                            }

                            // With more than 12 items, the pair at 11 and 12 is read here.
                            if (DaneFaktury.Count > 12)
                            {
                                try
                                {
                                    // The third pair is handled like the other two, so one record
                                    // yields at most three elements.
                                    if (Conversions.ToDouble(DaneFaktury[11].ToString().Replace(".", ",")) != 0d)
                                    {
                                        var eVATElement = (CDNRVAT.VATElement)withBlock.Elementy.AddNew(System.Reflection.Missing.Value);
                                        // wartosc vat np. 40 dla 5%
                                        if (Conversions.ToDouble(DaneFaktury[12].ToString().Replace(".", ",")) != 0d)
                                        {
                                            eVATElement.Stawka = Math.Round(Conversions.ToDouble(DaneFaktury[12].ToString().Replace(".", ",")) * 100d / Conversions.ToDouble(DaneFaktury[11].ToString().Replace(".", ",")), 0, MidpointRounding.AwayFromZero); // stawka 0.05 zastapiona przez 5
                                            eVATElement.Flaga = 2;
                                        }
                                        else
                                        {
                                            eVATElement.Stawka = 0.0;
                                            eVATElement.Flaga = 2;
                                        }

                                        eVATElement.Odliczenia = 1;
                                        eVATElement.Netto = Conversions.ToDecimal(DaneFaktury[11].ToString().Replace(".", ","));
                                        eVATElement.VAT = Conversions.ToDecimal(DaneFaktury[12].ToString().Replace(".", ","));
                                        if (eVATElement.Netto < 0M)
                                            withBlock.Korekta = 1;
                                    }
                                }
                                catch (Exception ex)
                                {
                                    throw;
                                }
                            }
                        }


                        // The code takes an empty string to mean no clashing entry; any other text
                        // lists the clashing documents and the entry is not saved.
                        string duplikat = VAT.SprawdzDuplikatVATEx(0);
                        if (string.Equals(duplikat, ""))
                        {
                            // only Save
                            NewLateBinding.LateCall(Module_LogowanieAutomatyczne.JK_OPT_Sesja, null, "Save", new object[0], null, null, null, true);
                        }
                        else
                        {
                            // After a duplicate the session is left unsaved, and the next record
                            // creates a new one.
                            JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! - duplikacja z dokumentem(ami): " + duplikat, false);
                        }
                    }
                    catch (Exception ex)
                    {
                        // When there is an inner exception, its message is logged under the outer
                        // one so both levels of the error are seen.
                        if (!Information.IsNothing(ex.InnerException))
                            JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! " + "\r\n" + ex.Message + "\r\n" + ex.InnerException.Message, false);
                        else
                            JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! " + "\r\n" + ex.Message, false);
                    }
                    // The check runs after every record, whether it was saved, was a duplicate or
                    // failed, so in demo mode at most ten records are tried. & evaluates both
                    // sides, but with two bools it gives the same result as &&.
                    if (licznik >= 10 & demo)
                    {
                        JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#CWersja DEMO przenosi max 10 dokumentów!", false);
                        break;
                    }
                }
                // Logs out after the loop, so another run needs a new login first.
                JK_Bibliotekax_4.JK_Module_Optima.Wylogowanie();
                JK_ImportVAT_LANRITRO.My.MyProject.Application.DoEvents();
            }
            // The label is reset even when tbl_Faktury was empty.
            JK_ImportVAT_LANRITRO.My.MyProject.Forms.Form1.TSL_Status.Visible = true;
            JK_ImportVAT_LANRITRO.My.MyProject.Forms.Form1.TSL_Status.Text = "";
        }

        /// <summary>
        /// Saves one VAT entry per table row. With grouping on, only rows that have a c_nip go
        /// through here; the rest go to Dodaj_VatPA_LANRITRO.
        /// </summary>
        public static void Dodaj_Vat_LANRITRO(int licznik)
        {
            // An empty table skips the messages and the loop; only the status label is reset at
            // the end.
            if (_DataTable.Rows.Count > 0)
            {
                int ilosc;
                if (JK_ImportVAT_LANRITRO.My.MyProject.Forms.Form1.CheckBox_GrupujParagon.Checked)
                {
                    // This filter is the complement of "c_nip is null" in Dodaj_VatPA_LANRITRO, so
                    // with grouping on each row is handled by exactly one of the two routines.
                    ilosc = _DataTable.Select("not c_nip is null").Length;
                }
                else
                {
                    // Without grouping every row is taken, including rows with a null c_nip. Those
                    // turn into "" below and go to the contractor from
                    // JK_OPT_Uzyj_KNT_Nieokreslony.
                    ilosc = _DataTable.Select().Length;
                }
                // The count message gets the "#C" prefix and the ten-document note only when the
                // demo flag is set. ilosc is the size of the same selection the loop walks.
                JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis(Conversions.ToString(Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject(Interaction.IIf(JK_Bibliotekax_4.Module_JK_Licencja._Czy_Wersja_Demo, "#C", ""), "Liczba dokumentów do przeniesienia: "), ilosc), Interaction.IIf(JK_Bibliotekax_4.Module_JK_Licencja._Czy_Wersja_Demo, " - wersja DEMO przenosi max 10 dokumentów.", ""))), false);
                // The same count text also goes to the status tree at its top level.
                JK_Bibliotekax_4.Module_Form_StatusTree.Form_StatusTree_Opis_Dodaj(Conversions.ToString(Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject(Interaction.IIf(JK_Bibliotekax_4.Module_JK_Licencja._Czy_Wersja_Demo, "#C", ""), "Liczba dokumentów do przeniesienia: "), ilosc), Interaction.IIf(JK_Bibliotekax_4.Module_JK_Licencja._Czy_Wersja_Demo, " - wersja DEMO przenosi max 10 dokumentów.", ""))), JK_Bibliotekax_4.JK_TreeView.JK_Treenode_poziom.Poziom1, -1, JK_Bibliotekax_4.JK_TreeView.JK_StatusTree_Image.Ikona_Operatora_Debit, false, JK_Bibliotekax_4.JK_TreeView.Form_StatusTree_Dodaj_Opis_Kolory.Czarny);

                // Select runs again with the same filter that set ilosc, so the count and the rows
                // walked agree as long as the table does not change in between.
                foreach (DataRow JedenWiersz in JK_ImportVAT_LANRITRO.My.MyProject.Forms.Form1.CheckBox_GrupujParagon.Checked ? _DataTable.Select("not c_nip is null") : _DataTable.Select())
                {
                    // licznik continues from the value passed in. With 0 from Zapisz_PLIK_LANRITRO
                    // the first row shows as "(1 z ilosc)" and the last as "(ilosc z ilosc)".
                    licznik = checked(licznik + 1);
                    try
                    {
                        JK_ImportVAT_LANRITRO.My.MyProject.Forms.Form1.TSL_Status.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
                        // The label font is rebuilt at 8 points on every row, each time as a new
                        // Font object.
                        JK_ImportVAT_LANRITRO.My.MyProject.Forms.Form1.TSL_Status.Font = new System.Drawing.Font(JK_ImportVAT_LANRITRO.My.MyProject.Forms.Form1.TSL_Status.Font.SystemFontName, 8f, System.Drawing.FontStyle.Regular);

                        // A blank biz_name shows as "Paragon" in the log, but the entry itself
                        // uses first and last name instead; see PodNazwa.
                        JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis(Conversions.ToString(Operators.ConcatenateObject("(" + Conversions.ToString(licznik) + " z " + Conversions.ToString(ilosc) + ") Generuję zapisy VAT dla kontrahenta: ", (Interaction.IIf(string.Equals(JK_Bibliotekax_4.Module_JK_Funkcje.JK_Null(JedenWiersz["biz_name"], "").ToString().Trim(), ""), "Paragon", JK_Bibliotekax_4.Module_JK_Funkcje.JK_Null(JedenWiersz["biz_name"], ""))))), false);
                        JK_Bibliotekax_4.Module_Form_StatusTree.Form_StatusTree_Opis_Dodaj(Conversions.ToString(Operators.ConcatenateObject("(" + Conversions.ToString(licznik) + " z " + Conversions.ToString(ilosc) + ") Generuję zapisy VAT dla kontrahenta: ", (Interaction.IIf(string.Equals(JK_Bibliotekax_4.Module_JK_Funkcje.JK_Null(JedenWiersz["biz_name"], "").ToString().Trim(), ""), "Paragon", JK_Bibliotekax_4.Module_JK_Funkcje.JK_Null(JedenWiersz["biz_name"], ""))))), JK_Bibliotekax_4.JK_TreeView.JK_Treenode_poziom.Poziom1, -1, JK_Bibliotekax_4.JK_TreeView.JK_StatusTree_Image.Ikona_Bazy_Debit, false, JK_Bibliotekax_4.JK_TreeView.Form_StatusTree_Dodaj_Opis_Kolory.Czarny);

                        // The label carries the same text, with a line break before the contractor
                        // name.
                        JK_ImportVAT_LANRITRO.My.MyProject.Forms.Form1.TSL_Status.Text = Conversions.ToString(Operators.ConcatenateObject("(" + Conversions.ToString(licznik) + " z " + Conversions.ToString(ilosc) + ") Generuję zapisy VAT dla kontrahenta: " + Constants.vbNewLine, (Interaction.IIf(string.Equals(JK_Bibliotekax_4.Module_JK_Funkcje.JK_Null(JedenWiersz["biz_name"], "").ToString().Trim(), ""), "Paragon", JK_Bibliotekax_4.Module_JK_Funkcje.JK_Null(JedenWiersz["biz_name"], "")))));
                        // Lets the form show this row's text before the CDN calls for it start.
                        JK_ImportVAT_LANRITRO.My.MyProject.Application.DoEvents();

                        // tworzenie sesji
                        Module_LogowanieAutomatyczne.JK_OPT_Sesja = NewLateBinding.LateGet(Module_LogowanieAutomatyczne.JK_OPT_Login, null, "CreateSession", new object[0], null, null, null);
                        // tworzenie zapisu VAT
                        CDNRVAT.VAT VAT = (CDNRVAT.VAT)NewLateBinding.LateGet(NewLateBinding.LateGet(Module_LogowanieAutomatyczne.JK_OPT_Sesja, null, "CreateObject", new object[] { "CDN.RejestryVat" }, null, null, null), null, "AddNew", new object[0], null, null, null);
                        // dodaj podmiot zgodnie z przyjęta zasada
                        CDNHeal.Kontrahent RVATPodmiot = new CDNHeal.KontrahentClass();
                        // The rule is the same as in Dodaj_Vat: any file type but "CSV" sets the
                        // flag passed to contractor creation.
                        bool OznaczacKasowo = JK_ImportVAT_LANRITRO.My.MyProject.Forms.Form1.pom_TYP_PLIKU != "CSV";
                        // Each address part is trimmed before joining, so "x " and " y" give "x
                        // y", and an empty address2 leaves no trailing space.
                        string PodAdres = (Operators.ConcatenateObject(JedenWiersz["address1"], "").ToString().Trim() + " " + Operators.ConcatenateObject(JedenWiersz["address2"], "").ToString().Trim()).Trim();
                        // A null c_nip turns into "" through ToString and leads to the branch
                        // without a NIP below.
                        string PodNIP = JedenWiersz["c_nip"].ToString().Replace(" ", "").Replace("-", "").Trim();
                        // Without a biz_name the contractor name is firstname and lastname joined
                        // by one space.
                        object PodNazwa = Interaction.IIf(string.Equals(JedenWiersz["biz_name"].ToString().Trim(), ""), JedenWiersz["firstname"].ToString() + " " + JedenWiersz["lastname"].ToString(), JedenWiersz["biz_name"].ToString());
                        string PodPostalCode = JedenWiersz["postal_code"].ToString();
                        string PodCity = JedenWiersz["city"].ToString();
                        // Unlike PodAdres, the inner spaces of each part stay, so "x " and " y"
                        // give "x   y"; only the ends are trimmed.
                        object cUlica = (JedenWiersz["address1"].ToString() + " " + JedenWiersz["address2"].ToString()).Trim();
                        // dodanie kontrahenta
                        if (!string.Equals(JedenWiersz["c_nip"].ToString().Trim(), ""))
                        {
                            try
                            {
                                // The filter uses the NIP without spaces or dashes and with single
                                // quotes doubled, e.g. "12-34 56" is searched as Knt_Nip='123456'.
                                RVATPodmiot = (CDNHeal.Kontrahent)NewLateBinding.LateGet(NewLateBinding.LateGet(Module_LogowanieAutomatyczne.JK_OPT_Sesja, null, "CreateObject", new object[] { "CDN.Kontrahenci" }, null, null, null), null, "Item", new object[1] { "Knt_Nip='" + Interaction.IIf(string.Equals(Conversions.ToString(JK_Bibliotekax_4.Module_JK_Funkcje.JK_Null(JedenWiersz["c_nip"], "")).Trim(), ""), "Paragon", JK_Bibliotekax_4.Module_JK_Funkcje.JK_Null(JedenWiersz["c_nip"], "")).ToString().Replace(" ", "").Replace("-", "").Trim().Replace("'", "''") + "'" }, null, null, null);
                            }
                            catch (Exception ex)
                            {
                                // If the lookup throws, a contractor is made from the row's name,
                                // address parts and cleaned NIP, with empty strings in the two
                                // places where Dodaj_Vat passes "telefon" and "email".
                                RVATPodmiot = (CDNHeal.Kontrahent)JK_Bibliotekax_4.JK_Module_Optima.JK_OPT_Dodaj_KNT_dla_VAT(Module_LogowanieAutomatyczne.JK_OPT_Login, Module_LogowanieAutomatyczne.JK_OPT_Sesja, false, OznaczacKasowo, PodAdres, PodNIP, PodNIP, Conversions.ToString(PodNazwa), PodPostalCode, PodCity, Conversions.ToString(cUlica), "", "", "Polska");
                            }
                        }
                        else
                        {
                            // Reached for a c_nip that is blank or only spaces. With grouping on,
                            // such a row is not null, so it passes this routine's filter and still
                            // comes here.
                            JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis(Conversions.ToString(Operators.ConcatenateObject(Operators.ConcatenateObject("#PBłąd dodawania kontrahenta (brak NIP-u): ", NewLateBinding.LateGet(PodNazwa, null, "Trim", new object[0], null, null, null)), "|Użyję kontrahenta: !NIEOKREŚLONY!")), false);
                            // The row is booked on the contractor returned by
                            // JK_OPT_Uzyj_KNT_Nieokreslony, with an empty NIP but the row's name
                            // and address.
                            RVATPodmiot = (CDNHeal.Kontrahent)JK_Bibliotekax_4.JK_Module_Optima.JK_OPT_Uzyj_KNT_Nieokreslony(Module_LogowanieAutomatyczne.JK_OPT_Sesja, OznaczacKasowo, PodAdres, "", Conversions.ToString(PodNazwa), PodPostalCode, PodCity, Conversions.ToString(cUlica), "", "", "Polska");
                        }

                        // dodanie podmiotu do zapisu VAT
                        ((CDNRVAT.IVAT)VAT).PodmiotTyp = RVATPodmiot.PodmiotTyp;
                        ((CDNRVAT.IVAT)VAT).PodID = RVATPodmiot.ID;
                        ((CDNRVAT.IVAT)VAT).Podmiot = (CDNHeal.IPodmiot)RVATPodmiot;
                        // ustawienie NipE
                        ((CDNRVAT.IVAT)VAT).NipE = RVATPodmiot.NipE;
                        // setting properties of the entry
                        {
                            ((CDNRVAT.IVAT)VAT).Dokument = Conversions.ToString(JedenWiersz["invoice_number"]);
                            ((CDNRVAT.IVAT)VAT).JPK_FA = 1;
                            ((CDNRVAT.IVAT)VAT).Typ = 2;
                            ((CDNRVAT.IVAT)VAT).Rejestr = "SPRZEDAŻ";
                            ((CDNRVAT.IVAT)VAT).DataZap = Conversions.ToDate(Strings.Format(Conversions.ToDate(Strings.Mid(JedenWiersz["issue_date"].ToString(), 1, 10)), "yyyy-MM-dd"));
                            ((CDNRVAT.IVAT)VAT).DataOpe = Conversions.ToDate(Strings.Format(Conversions.ToDate(Strings.Mid(JedenWiersz["issue_date"].ToString(), 1, 10)), "yyyy-MM-dd"));
                            ((CDNRVAT.IVAT)VAT).DataWys = Conversions.ToDate(Strings.Format(Conversions.ToDate(Strings.Mid(JedenWiersz["issue_date"].ToString(), 1, 10)), "yyyy-MM-dd"));


                            // opcjonalnie mozemy podac forme platnosci wyszukana po jej nazwie
                            ((CDNRVAT.IVAT)VAT).FormaPlatnosci = (OP_KASBOLib.FormaPlatnosci)NewLateBinding.LateGet(NewLateBinding.LateGet(Module_LogowanieAutomatyczne.JK_OPT_Sesja, null, "CreateObject", new object[] { "CDN.FormyPlatnosci" }, null, null, null), null, "Item", new object[] { "FPl_Nazwa='przelew'" }, null, null, null);

                            // Each row gives exactly one element. vat_rate is a fraction scaled to
                            // percent, so "0.23" gives about 23 and a blank rate gives 0. Net and
                            // VAT go through double before decimal, and a blank vat_value counts
                            // as 0. A blank net_value does not convert and sends the row to the
                            // catch below.
                            CDNRVAT.VATElement eVATElement = (CDNRVAT.VATElement)((CDNRVAT.IVAT)VAT).Elementy.AddNew(System.Reflection.Missing.Value);
                            ((CDNRVAT.IVATElement)eVATElement).Stawka = Conversions.ToDouble(Interaction.IIf(string.Equals(JedenWiersz["vat_rate"].ToString().Replace(".", ",").Trim(), ""), 0, JedenWiersz["vat_rate"].ToString().Replace(".", ","))) * 100d;
                            ((CDNRVAT.IVATElement)eVATElement).Odliczenia = 1;
                            ((CDNRVAT.IVATElement)eVATElement).RodzajZakupu = 4;
                            ((CDNRVAT.IVATElement)eVATElement).Netto = new decimal(Conversions.ToDouble(Operators.ConcatenateObject(JedenWiersz["net_value"], "").ToString().Replace(".", ",")));
                            ((CDNRVAT.IVATElement)eVATElement).VAT = new decimal(Conversions.ToDouble(Interaction.IIf(string.Equals(Operators.ConcatenateObject(JedenWiersz["vat_value"], "").ToString().Replace(".", ",").Trim(), ""), 0, Operators.ConcatenateObject(JedenWiersz["vat_value"], "").ToString().Replace(".", ",").Trim())));
                        }

                        // This is the same duplicate check as in Dodaj_Vat: an empty string means
                        // no clash, and only then is the session saved.
                        string duplikat = VAT.SprawdzDuplikatVATEx(0);
                        if (string.Equals(duplikat, ""))
                        {
                            // only Save
                            NewLateBinding.LateCall(Module_LogowanieAutomatyczne.JK_OPT_Sesja, null, "Save", new object[0], null, null, null, true);
                            // The tree is updated with the OK icon at level three only after Save
                            // has returned without throwing.
                            JK_Bibliotekax_4.Module_Form_StatusTree.Form_StatusTree_Opis_Zmien(null, JK_Bibliotekax_4.JK_TreeView.JK_Treenode_poziom.Poziom3, -1, JK_Bibliotekax_4.JK_TreeView.JK_StatusTree_Image.Ikona_Dokumentu_OK, false, JK_Bibliotekax_4.JK_TreeView.Form_StatusTree_Dodaj_Opis_Kolory.Czarny);
                        }
                        else
                        {
                            // A duplicate is logged to the status log and, in red, to the tree,
                            // and the row is not saved.
                            JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! - duplikacja z dokumentem(ami)(VanID): " + duplikat, false);
                            JK_Bibliotekax_4.Module_Form_StatusTree.Form_StatusTree_Opis_Dodaj("#CBłąd generowania zapisu VAT! - duplikacja z dokumentem(ami)(VanID): " + duplikat, JK_Bibliotekax_4.JK_TreeView.JK_Treenode_poziom.Poziom3, -1, JK_Bibliotekax_4.JK_TreeView.JK_StatusTree_Image.Ikona_Dokumentu_BledCSV, false, JK_Bibliotekax_4.JK_TreeView.Form_StatusTree_Dodaj_Opis_Kolory.Czerwony);
                            JK_Bibliotekax_4.Module_Form_StatusTree.Form_StatusTree_Opis_Zmien(null, JK_Bibliotekax_4.JK_TreeView.JK_Treenode_poziom.Poziom3, -1, JK_Bibliotekax_4.JK_TreeView.JK_StatusTree_Image.Ikona_Dokumentu_BledCSV, false, JK_Bibliotekax_4.JK_TreeView.Form_StatusTree_Dodaj_Opis_Kolory.Czerwony);
                        }
                    }
                    catch (Exception ex)
                    {
                        // Errors from any step of the row, from creating the session through Save,
                        // are logged with the inner message when there is one, and the loop goes
                        // on to the next row.
                        if (!Information.IsNothing(ex.InnerException))
                        {
                            JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! " + "\r\n" + ex.Message + "\r\n" + ex.InnerException.Message, false);
                            JK_Bibliotekax_4.Module_Form_StatusTree.Form_StatusTree_Opis_Dodaj("#CBłąd generowania zapisu VAT! " + "\r\n" + ex.Message + "\r\n" + ex.InnerException.Message, JK_Bibliotekax_4.JK_TreeView.JK_Treenode_poziom.Poziom3, -1, JK_Bibliotekax_4.JK_TreeView.JK_StatusTree_Image.Ikona_Dokumentu_BledCSV, false, JK_Bibliotekax_4.JK_TreeView.Form_StatusTree_Dodaj_Opis_Kolory.Czerwony);
                            JK_Bibliotekax_4.Module_Form_StatusTree.Form_StatusTree_Opis_Zmien(null, JK_Bibliotekax_4.JK_TreeView.JK_Treenode_poziom.Poziom3, -1, JK_Bibliotekax_4.JK_TreeView.JK_StatusTree_Image.Ikona_Dokumentu_BledCSV, false, JK_Bibliotekax_4.JK_TreeView.Form_StatusTree_Dodaj_Opis_Kolory.Czerwony);
                        }
                        else
                        {
                            JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! " + "\r\n" + ex.Message, false);
                            JK_Bibliotekax_4.Module_Form_StatusTree.Form_StatusTree_Opis_Dodaj("#CBłąd generowania zapisu VAT! " + "\r\n" + ex.Message, JK_Bibliotekax_4.JK_TreeView.JK_Treenode_poziom.Poziom3, -1, JK_Bibliotekax_4.JK_TreeView.JK_StatusTree_Image.Ikona_Dokumentu_BledCSV, false, JK_Bibliotekax_4.JK_TreeView.Form_StatusTree_Dodaj_Opis_Kolory.Czerwony);
                            JK_Bibliotekax_4.Module_Form_StatusTree.Form_StatusTree_Opis_Zmien(null, JK_Bibliotekax_4.JK_TreeView.JK_Treenode_poziom.Poziom3, -1, JK_Bibliotekax_4.JK_TreeView.JK_StatusTree_Image.Ikona_Dokumentu_BledCSV, false, JK_Bibliotekax_4.JK_TreeView.Form_StatusTree_Dodaj_Opis_Kolory.Czerwony);
                        }
                    }
                }
                // The loop above walks every selected row either way; in demo mode this note is
                // repeated after it.
                if (JK_Bibliotekax_4.Module_JK_Licencja._Czy_Wersja_Demo)
                {
                    JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#CWersja DEMO przenosi max 10 dokumentów.", false);
                    JK_Bibliotekax_4.Module_Form_StatusTree.Form_StatusTree_Opis_Dodaj("#CWersja DEMO przenosi max 10 dokumentów.", JK_Bibliotekax_4.JK_TreeView.JK_Treenode_poziom.Poziom1, -1, JK_Bibliotekax_4.JK_TreeView.JK_StatusTree_Image.Ikona_Dokumentu_BledCSV, false, JK_Bibliotekax_4.JK_TreeView.Form_StatusTree_Dodaj_Opis_Kolory.Czerwony);
                }
                JK_ImportVAT_LANRITRO.My.MyProject.Application.DoEvents();
            }
            // The label is reset even for an empty table.
            JK_ImportVAT_LANRITRO.My.MyProject.Forms.Form1.TSL_Status.Visible = true;
            JK_ImportVAT_LANRITRO.My.MyProject.Forms.Form1.TSL_Status.Text = "";
        }

        /// <summary>
        /// Sums the rows without a NIP, or every row when grouping is off, by VAT rate and saves
        /// them as one entry on contractor ID 1, named and dated by the month of the first selected
        /// row. licznik is shared with the caller by ref, so the caller's count goes on from here.
        /// </summary>
        public static void Dodaj_VatPA_LANRITRO(ref int licznik)
        {
            if (_DataTable.Rows.Count > 0)
            {
                int ilosc;
                DataRow[] wiersze;
                if (JK_ImportVAT_LANRITRO.My.MyProject.Forms.Form1.CheckBox_GrupujParagon.Checked)
                {
                    // This is the exact complement of Dodaj_Vat_LANRITRO's filter: only rows whose
                    // c_nip is null, not empty strings.
                    wiersze = _DataTable.Select("c_nip is null");
                }
                else
                {
                    // With grouping off, every row of the table is summed.
                    wiersze = _DataTable.Select();
                }
                // ilosc is taken from the same array the loop walks, so the "(n z ilosc)" numbers
                // agree.
                ilosc = wiersze.Length;
                JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis(Conversions.ToString(Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject(Interaction.IIf(JK_Bibliotekax_4.Module_JK_Licencja._Czy_Wersja_Demo, "#C", ""), "Liczba dokumentów do przeniesienia: "), ilosc), Interaction.IIf(JK_Bibliotekax_4.Module_JK_Licencja._Czy_Wersja_Demo, " - wersja DEMO przenosi max 10 dokumentów.", ""))), false);
                JK_Bibliotekax_4.Module_Form_StatusTree.Form_StatusTree_Opis_Dodaj(Conversions.ToString(Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject(Interaction.IIf(JK_Bibliotekax_4.Module_JK_Licencja._Czy_Wersja_Demo, "#C", ""), "Liczba dokumentów do przeniesienia: "), ilosc), Interaction.IIf(JK_Bibliotekax_4.Module_JK_Licencja._Czy_Wersja_Demo, " - wersja DEMO przenosi max 10 dokumentów.", ""))), JK_Bibliotekax_4.JK_TreeView.JK_Treenode_poziom.Poziom1, -1, JK_Bibliotekax_4.JK_TreeView.JK_StatusTree_Image.Ikona_Operatora_Debit, false, JK_Bibliotekax_4.JK_TreeView.Form_StatusTree_Dodaj_Opis_Kolory.Czarny);
                // The grouping is announced before any row is read, so the message appears even
                // when no row sums.
                JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("Grupowanie zapisów bez NIP do jednego zapisu VAT", false);
                JK_Bibliotekax_4.Module_Form_StatusTree.Form_StatusTree_Opis_Dodaj("Grupowanie zapisów bez NIP do jednego zapisu VAT", JK_Bibliotekax_4.JK_TreeView.JK_Treenode_poziom.Poziom1, -1, JK_Bibliotekax_4.JK_TreeView.JK_StatusTree_Image.Ikona_Bazy_Debit, false, JK_Bibliotekax_4.JK_TreeView.Form_StatusTree_Dodaj_Opis_Kolory.Czarny);
                // Running totals in double, one a VAT rate. They are converted to decimal only when
                // the elements are filled.
                var sumanetto = new System.Collections.Generic.Dictionary<double, double>();
                var sumavat = new System.Collections.Generic.Dictionary<double, double>();
                foreach (DataRow JedenWiersz in wiersze)
                {
                    {
                        licznik = checked(licznik + 1);
                        // The log names each receipt's document number, although the saved entry
                        // carries only the monthly name.
                        JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis(Conversions.ToString(Operators.ConcatenateObject(Operators.ConcatenateObject("(" + Conversions.ToString(licznik) + " z " + Conversions.ToString(ilosc) + ") Sumuję zapisy VAT (dokument: "
                                , JedenWiersz["invoice_number"]) + ") dla kontrahenta: ", (Interaction.IIf(string.Equals(JK_Bibliotekax_4.Module_JK_Funkcje.JK_Null(JedenWiersz["biz_name"], "").ToString().Trim(), ""), "Paragon", JK_Bibliotekax_4.Module_JK_Funkcje.JK_Null(JedenWiersz["biz_name"], ""))))), false);
                        JK_Bibliotekax_4.Module_Form_StatusTree.Form_StatusTree_Opis_Zmien(Conversions.ToString(Operators.ConcatenateObject(Operators.ConcatenateObject("(" + Conversions.ToString(licznik) + " z " + Conversions.ToString(ilosc)
                                                                                                                                                                   + ") Sumuję zapisy VAT (dokument: "
                                                                                                                                                                   , JedenWiersz["invoice_number"]) + ") dla kontrahenta: ", (Interaction.IIf(string.Equals(JK_Bibliotekax_4.Module_JK_Funkcje.JK_Null(JedenWiersz["biz_name"], "").ToString().Trim(), ""), "Paragon", JK_Bibliotekax_4.Module_JK_Funkcje.JK_Null(JedenWiersz["biz_name"], ""))))), JK_Bibliotekax_4.JK_TreeView.JK_Treenode_poziom.Poziom5, -1, JK_Bibliotekax_4.JK_TreeView.JK_StatusTree_Image.Ikona_Bazy_Debit, false, JK_Bibliotekax_4.JK_TreeView.Form_StatusTree_Dodaj_Opis_Kolory.Czarny);

                        JK_ImportVAT_LANRITRO.My.MyProject.Forms.Form1.TSL_Status.Text = Conversions.ToString(Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject(Operators.ConcatenateObject("(" + Conversions.ToString(licznik) + " z " + Conversions.ToString(ilosc) + ") Sumuję zapisy VAT (dokument: "
                            , JedenWiersz["invoice_number"]), ")"), Constants.vbNewLine), " dla kontrahenta: "), (Interaction.IIf(string.Equals(JK_Bibliotekax_4.Module_JK_Funkcje.JK_Null(JedenWiersz["biz_name"], "").ToString().Trim(), ""), "Paragon", JK_Bibliotekax_4.Module_JK_Funkcje.JK_Null(JedenWiersz["biz_name"], "")))));
                        JK_ImportVAT_LANRITRO.My.MyProject.Application.DoEvents();
                        // Blank amounts count as 0 instead of failing the whole group. A
                        // non-numeric value is reported, and the row is left out of the sums.
                        try
                        {
                            // The rate key is the fraction times 100, so "0.23" and "0,23" fall
                            // under the same key, and a blank rate files the row under 0.
                            double stawka = Conversions.ToDouble(Interaction.IIf(string.Equals(JedenWiersz["vat_rate"].ToString().Replace(".", ",").Trim(), ""), 0, JedenWiersz["vat_rate"].ToString().Replace(".", ",").Trim())) * 100d;
                            double netto = Conversions.ToDouble(Interaction.IIf(string.Equals(JedenWiersz["net_value"].ToString().Replace(".", ",").Trim(), ""), 0, JedenWiersz["net_value"].ToString().Replace(".", ",").Trim()));
                            double vat = Conversions.ToDouble(Interaction.IIf(string.Equals(JedenWiersz["vat_value"].ToString().Replace(".", ",").Trim(), ""), 0, JedenWiersz["vat_value"].ToString().Replace(".", ",").Trim()));
                            // The first row at a rate opens both totals at 0, so sumanetto and
                            // sumavat always hold the same keys.
                            if (!sumanetto.ContainsKey(stawka))
                            {
                                sumanetto.Add(stawka, 0d);
                                sumavat.Add(stawka, 0d);
                            }
                            // Example: the rows (0.23, net 100, VAT 23), (0.23, net 50, VAT 11.5)
                            // and (0.08, net 10, VAT 0.8) leave two keys, about 23 with totals 150
                            // and 34.5, and about 8 with 10 and 0.8.
                            sumanetto[stawka] += netto;
                            sumavat[stawka] += vat;
                        }
                        catch (Exception ex)
                        {
                            // The row is still counted in licznik and shown in the progress text,
                            // but adds nothing to the totals.
                            JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! " + "\r\n" + ex.Message, false);
                        }
                    }
                }

                // No summed rows means no entry. A month with no receipts creates nothing.
                if (sumanetto.Count > 0)
                {
                    // One session and one entry serve the whole group, so a failure anywhere below
                    // loses the whole monthly entry rather than a single row.
                    try
                    {
                        // tworzenie sesji
                        Module_LogowanieAutomatyczne.JK_OPT_Sesja = NewLateBinding.LateGet(Module_LogowanieAutomatyczne.JK_OPT_Login, null, "CreateSession", new object[0], null, null, null);

                        // tworzenie zapisu VAT
                        CDNRVAT.VAT VAT = (CDNRVAT.VAT)NewLateBinding.LateGet(NewLateBinding.LateGet(Module_LogowanieAutomatyczne.JK_OPT_Sesja, null, "CreateObject", new object[] { "CDN.RejestryVat" }, null, null, null), null, "AddNew", new object[0], null, null, null);


                        // dodanie podmiotu na nieokreślony (id=1) 
                        // dodanie podmiotu do zapisu VAT
                        CDNHeal.Kontrahent RVATPodmiot = (CDNHeal.Kontrahent)NewLateBinding.LateGet(NewLateBinding.LateGet(Module_LogowanieAutomatyczne.JK_OPT_Sesja, null, "CreateObject", new object[] { "CDN.Kontrahenci" }, null, null, null), null, "Item", new object[] { " Knt_KntID = 1 " }, null, null, null);
                        ((CDNRVAT.IVAT)VAT).Podmiot = (CDNHeal.IPodmiot)RVATPodmiot;
                        // setting properties of the entry
                        {
                            // The name comes from column 1 of the first selected row. It is set to
                            // day 1, moved a month on and back a day, and printed as yyyy-MM,
                            // which gives that row's own month. For example, the 15th becomes the
                            // 1st, then the 1st of the next month, then the last day of the first
                            // month, and the name is "Paragony z" plus that year-month.
                            DateTime DWysTemp = Conversions.ToDate(Strings.Format(Conversions.ToDate(wiersze[0][1]), "yyyy-MM-01"));
                            ((CDNRVAT.IVAT)VAT).Nazwa1 = "Paragony z " + Strings.Format(DWysTemp.AddMonths(1).AddDays(-1d), "yyyy-MM");
                            ((CDNRVAT.IVAT)VAT).NipE = RVATPodmiot.NipE;
                            DWysTemp = Conversions.ToDate(Strings.Format(Conversions.ToDate(wiersze[0][1]), "yyyy-MM-01"));
                            ((CDNRVAT.IVAT)VAT).Dokument = "Paragony z " + Strings.Format(DWysTemp.AddMonths(1).AddDays(-1d), "yyyy-MM");
                            ((CDNRVAT.IVAT)VAT).JPK_FA = 1;
                            ((CDNRVAT.IVAT)VAT).Typ = 2;
                            ((CDNRVAT.IVAT)VAT).Rejestr = "SPRZEDAŻ";
                            // The three dates use the first row's issue_date cut to ten
                            // characters, then the last day of its month, e.g. any day in a 30-day
                            // month gives the 30th. Rows from other months in wiersze are still
                            // summed into this one entry.
                            DWysTemp = Conversions.ToDate(Strings.Format(Conversions.ToDate(Strings.Mid(wiersze[0]["issue_date"].ToString(), 1, 10)), "yyyy-MM-01"));
                            ((CDNRVAT.IVAT)VAT).DataZap = DWysTemp.AddMonths(1).AddDays(-1d);
                            DWysTemp = Conversions.ToDate(Strings.Format(Conversions.ToDate(Strings.Mid(wiersze[0]["issue_date"].ToString(), 1, 10)), "yyyy-MM-01"));
                            ((CDNRVAT.IVAT)VAT).DataOpe = DWysTemp.AddMonths(1).AddDays(-1d);
                            DWysTemp = Conversions.ToDate(Strings.Format(Conversions.ToDate(Strings.Mid(wiersze[0]["issue_date"].ToString(), 1, 10)), "yyyy-MM-01"));
                            ((CDNRVAT.IVAT)VAT).DataWys = DWysTemp.AddMonths(1).AddDays(-1d);


                            // opcjonalnie mozemy podac forme platnosci wyszukana po jej nazwie
                            ((CDNRVAT.IVAT)VAT).FormaPlatnosci = (OP_KASBOLib.FormaPlatnosci)NewLateBinding.LateGet(NewLateBinding.LateGet(Module_LogowanieAutomatyczne.JK_OPT_Sesja, null, "CreateObject", new object[] { "CDN.FormyPlatnosci" }, null, null, null), null, "Item", new object[] { "FPl_Nazwa='przelew'" }, null, null, null);

                            // dodanie elementu VAT, one a rate
                            foreach (double stawka in sumanetto.Keys)
                            {
                                // Each rate yields one element, in the dictionary's key order.
                                // Convert.ToDecimal keeps at most 15 significant digits, so a
                                // double sum such as 34.500000000000007 is stored as 34.5.
                                CDNRVAT.VATElement eVATElement = (CDNRVAT.VATElement)((CDNRVAT.IVAT)VAT).Elementy.AddNew(System.Reflection.Missing.Value);
                                ((CDNRVAT.IVATElement)eVATElement).Stawka = stawka;
                                ((CDNRVAT.IVATElement)eVATElement).Odliczenia = 1;
                                ((CDNRVAT.IVATElement)eVATElement).RodzajZakupu = 4;
                                ((CDNRVAT.IVATElement)eVATElement).Netto = Convert.ToDecimal(sumanetto[stawka]);
                                ((CDNRVAT.IVATElement)eVATElement).VAT = Convert.ToDecimal(sumavat[stawka]);
                            }

                            // Saving the session stores the monthly entry with all its elements at
                            // once.
                            NewLateBinding.LateCall(Module_LogowanieAutomatyczne.JK_OPT_Sesja, null, "Save", new object[0], null, null, null, true);

                            // The tree line repeats the month worked out from column 1 of the
                            // first row, the same one used for the entry's name.
                            JK_Bibliotekax_4.Module_Form_StatusTree.Form_StatusTree_Opis_Dodaj("Generuję zapis VAT dla Paragony z " + Strings.Format(Conversions.ToDate(Strings.Format(Conversions.ToDate(wiersze[0][1]), "yyyy-MM-01")).AddMonths(1).AddDays(-1d), "yyyy-MM"), JK_Bibliotekax_4.JK_TreeView.JK_Treenode_poziom.Poziom3, -1, JK_Bibliotekax_4.JK_TreeView.JK_StatusTree_Image.Ikona_Dokumentu_OK, false, JK_Bibliotekax_4.JK_TreeView.Form_StatusTree_Dodaj_Opis_Kolory.Czarny);
                            JK_Bibliotekax_4.Module_Form_StatusTree.Form_StatusTree_Opis_Zmien(null, JK_Bibliotekax_4.JK_TreeView.JK_Treenode_poziom.Poziom3, -1, JK_Bibliotekax_4.JK_TreeView.JK_StatusTree_Image.Ikona_Dokumentu_OK, false, JK_Bibliotekax_4.JK_TreeView.Form_StatusTree_Dodaj_Opis_Kolory.Czarny);
                        }
                    }
                    catch (Exception ex)
                    {
                        // A failure of the group entry is reported in the same way as in the
                        // per-row routines: in the log and, in red, in the tree.
                        if (!Information.IsNothing(ex.InnerException))
                        {
                            JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! " + "\r\n" + ex.Message + "\r\n" + ex.InnerException.Message, false);
                            JK_Bibliotekax_4.Module_Form_StatusTree.Form_StatusTree_Opis_Dodaj("#CBłąd generowania zapisu VAT! " + "\r\n" + ex.Message + "\r\n" + ex.InnerException.Message, JK_Bibliotekax_4.JK_TreeView.JK_Treenode_poziom.Poziom3, -1, JK_Bibliotekax_4.JK_TreeView.JK_StatusTree_Image.Ikona_Dokumentu_BledCSV, false, JK_Bibliotekax_4.JK_TreeView.Form_StatusTree_Dodaj_Opis_Kolory.Czerwony);
                            JK_Bibliotekax_4.Module_Form_StatusTree.Form_StatusTree_Opis_Zmien(null, JK_Bibliotekax_4.JK_TreeView.JK_Treenode_poziom.Poziom3, -1, JK_Bibliotekax_4.JK_TreeView.JK_StatusTree_Image.Ikona_Dokumentu_BledCSV, false, JK_Bibliotekax_4.JK_TreeView.Form_StatusTree_Dodaj_Opis_Kolory.Czerwony);
                        }
                        else
                        {
                            JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! " + "\r\n" + ex.Message, false);
                            JK_Bibliotekax_4.Module_Form_StatusTree.Form_StatusTree_Opis_Dodaj("#CBłąd generowania zapisu VAT! " + "\r\n" + ex.Message, JK_Bibliotekax_4.JK_TreeView.JK_Treenode_poziom.Poziom3, -1, JK_Bibliotekax_4.JK_TreeView.JK_StatusTree_Image.Ikona_Dokumentu_BledCSV, false, JK_Bibliotekax_4.JK_TreeView.Form_StatusTree_Dodaj_Opis_Kolory.Czerwony);
                            JK_Bibliotekax_4.Module_Form_StatusTree.Form_StatusTree_Opis_Zmien(null, JK_Bibliotekax_4.JK_TreeView.JK_Treenode_poziom.Poziom3, -1, JK_Bibliotekax_4.JK_TreeView.JK_StatusTree_Image.Ikona_Dokumentu_BledCSV, false, JK_Bibliotekax_4.JK_TreeView.Form_StatusTree_Dodaj_Opis_Kolory.Czerwony);
                        }
                    }
                }

                // In demo mode the note follows the group, as it does in Dodaj_Vat_LANRITRO.
                if (JK_Bibliotekax_4.Module_JK_Licencja._Czy_Wersja_Demo)
                {
                    JK_Bibliotekax_4.Module_Form_Status.Form_Status_Dodaj_Opis("#CWersja DEMO przenosi max 10 dokumentów.", false);
                    JK_Bibliotekax_4.Module_Form_StatusTree.Form_StatusTree_Opis_Dodaj("#CWersja DEMO przenosi max 10 dokumentów.", JK_Bibliotekax_4.JK_TreeView.JK_Treenode_poziom.Poziom1, -1, JK_Bibliotekax_4.JK_TreeView.JK_StatusTree_Image.Ikona_Dokumentu_BledCSV, false, JK_Bibliotekax_4.JK_TreeView.Form_StatusTree_Dodaj_Opis_Kolory.Czerwony);
                }
                JK_ImportVAT_LANRITRO.My.MyProject.Application.DoEvents();
            }
            // The label is reset even when the table was empty.
            JK_ImportVAT_LANRITRO.My.MyProject.Forms.Form1.TSL_Status.Visible = true;
            JK_ImportVAT_LANRITRO.My.MyProject.Forms.Form1.TSL_Status.Text = "";
        }
    }
}
