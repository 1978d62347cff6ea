/*
 * Reads and fills a bid price table in a page that Internet Explorer has open, driving it through
 * COM and late binding. GetCVmoiThau and SetGiaThau each find the open window whose URL matches,
 * click the pager link to page 1 and hand the document to a recursive worker. getTable copies rows
 * into a DataTable. setTable walks the same rows with a running row index and writes unit prices
 * into the page's input boxes. Both workers move to the next page by clicking a pager link and
 * reading the same document object again, so web rows and DataTable rows must line up in order.
 */
using System;
using System.Collections;
using System.Data;
using System.Globalization;
using Microsoft.VisualBasic.CompilerServices;
using mshtml;
using SHDocVw;

namespace VeltaRa
{
    [StandardModule]
    public sealed class Online
    {
        /// <summary>
        /// Returns the table rows from every page, in page order, as Stt, Name, Amount and Unit.
        /// Throws when no matching browser window is open.
        /// </summary>
        public static DataTable GetCVmoiThau()
        {
			InternetExplorer internetExplorer = null;
			string host = "muasamcong.mpi.gov.vn:8081/";
			string pathFragment = "/bang_gia_xl";
			// ShellWindows is the shell's collection of open windows. Only the first window
			// whose URL holds both the host and the path fragment is used.
			foreach (InternetExplorer candidate in new ShellWindows())
			{
				if (candidate.LocationURL.Contains(host) && candidate.LocationURL.Contains(pathFragment))
				{
					internetExplorer = candidate;
					break;
				}
			}
			if (internetExplorer == null)
			{
				throw new Exception("Xin hãy mở trang web 'Mẫu số 18. BẢNG TỔNG HỢP GIÁ DỰ THẦU'");
			}
			HTMLDocument ieDoc = (HTMLDocument) internetExplorer.Document;
			int pageNo = 1;
			// Rewinds to the first page by clicking the pager link whose page number is 1. With no
			// such link, or no pager at all, reading starts from the page shown, which is still
			// counted as page 1.
			IHTMLElement nextBackTable = ieDoc.getElementById("nextBackTable");
			if (nextBackTable != null)
			{
				object links = NewLateBinding.LateGet(nextBackTable, null, "getElementsByTagName", new object[] {"a"}, null, null, null);
				foreach (IHTMLElement link in (IEnumerable) links)
				{
					string href = Conversions.ToString(link.getAttribute("href", 0));
					if (!string.IsNullOrEmpty(href))
					{
						// A pager href is used only when it splits into exactly four comma parts,
						// and the third part is the page number. For parts a, b, 3 and c,
						// linkPageNo is 3. int.Parse throws if that part is not a whole number.
						string[] hrefParts = href.Split(new char[] {','});
						if (hrefParts.Length == 4)
						{
							int linkPageNo = int.Parse(hrefParts[2]);
							if (linkPageNo == 1)
							{
								link.click();
								pageNo = linkPageNo;
								break;
							}
						}
					}
				}
			}
			// The columns are added without a type, so they are string columns and the parsed
			// amount is stored converted to a string.
			DataTable dt = new DataTable();
			dt.Columns.Add("Stt");
			dt.Columns.Add("Name");
			dt.Columns.Add("Amount");
			dt.Columns.Add("Unit");
			getTable(ieDoc, pageNo, ref dt);
			return dt;
        }
        /// <summary>
        /// Appends the current page's rows to dt, then clicks the first pager link beyond pageNo
        /// and calls itself for that page. Each page adds one level of recursion, and rows are only
        /// appended, never cleared.
        /// </summary>
        private static void getTable(HTMLDocument ieDoc, int pageNo, ref DataTable dt)
        {
			foreach (object row in (IEnumerable) NewLateBinding.LateGet(ieDoc.getElementById("egp_table_works"), null, "Rows", new object[0], null, null, null))
			{
				// Skips header rows, whose parent element has class table-th-center, and the title
				// row whose first cell text contains the bid price summary heading.
				if (Operators.ConditionalCompareObjectEqual(NewLateBinding.LateGet(NewLateBinding.LateGet(row, null, "ParentElement", new object[0], null, null, null), null, "ClassName", new object[0], null, null, null), "table-th-center", false) || (NewLateBinding.LateGet(NewLateBinding.LateGet(row, null, "Cells", new object[] {0}, null, null, null), null, "outerText", new object[0], null, null, null) != null && NewLateBinding.LateGet(NewLateBinding.LateGet(row, null, "Cells", new object[] {0}, null, null, null), null, "outerText", new object[0], null, null, null).ToString().Contains("Tổng hợp giá dự thầu ")))
				{
					continue;
				}
				else if (NewLateBinding.LateGet(row, null, "Cells", new object[] {4}, null, null, null) == null)
				{
					// A row without a fifth cell (Cells with index 4 gives null) keeps only its
					// number and name. Amount and Unit stay null.
					dt.Rows.Add(new object[]
					{
						NewLateBinding.LateGet(NewLateBinding.LateGet(row, null, "Cells", new object[] {0}, null, null, null), null, "outerText", new object[0], null, null, null),
						NewLateBinding.LateGet(NewLateBinding.LateGet(row, null, "Cells", new object[] {1}, null, null, null), null, "outerText", new object[0], null, null, null),
						null,
						null
					});
				}
				else
				{
					// Converts a quantity such as "1.234,5" to 1234.5 by dropping dot
					// separators and turning the decimal comma into a dot. The result is
					// parsed with the invariant culture, which uses a dot as the decimal
					// point.
					double amount = double.Parse(Conversions.ToString(NewLateBinding.LateGet(NewLateBinding.LateGet(row, null, "Cells", new object[] {3}, null, null, null), null, "outerText", new object[0], null, null, null)).Replace(".", "").Replace(",", "."), CultureInfo.InvariantCulture);
					// A priced row takes Stt from cell 0, Name from cell 1, the amount from cell 3
					// and Unit from cell 4. Cell 2 is not read.
					dt.Rows.Add(new object[]
					{
						NewLateBinding.LateGet(NewLateBinding.LateGet(row, null, "Cells", new object[] {0}, null, null, null), null, "outerText", new object[0], null, null, null),
						NewLateBinding.LateGet(NewLateBinding.LateGet(row, null, "Cells", new object[] {1}, null, null, null), null, "outerText", new object[0], null, null, null),
						amount,
						NewLateBinding.LateGet(NewLateBinding.LateGet(row, null, "Cells", new object[] {4}, null, null, null), null, "outerText", new object[0], null, null, null)
					});
				}
			}
			// Finds the next page: the first link, in pager order, whose page number is greater
			// than pageNo. On page 2 with links to 1, 3 and 4, link 1 is passed over and link 3 is
			// clicked. With no later link, the recursion ends.
			IHTMLElement nextBackTable = ieDoc.getElementById("nextBackTable");
			if (nextBackTable != null)
			{
				object links = NewLateBinding.LateGet(nextBackTable, null, "getElementsByTagName", new object[] {"a"}, null, null, null);
				foreach (IHTMLElement link in (IEnumerable) links)
				{
					string href = Conversions.ToString(link.getAttribute("href", 0));
					if (!string.IsNullOrEmpty(href))
					{
						string[] hrefParts = href.Split(new char[] {','});
						if (hrefParts.Length == 4)
						{
							int linkPageNo = int.Parse(hrefParts[2]);
							if (pageNo < linkPageNo)
							{
								link.click();
								getTable(ieDoc, linkPageNo, ref dt);
								break;
							}
						}
					}
				}
			}
        }
        /// <summary>
        /// Writes unit prices from dt into the page. dt needs Amount, Unit and DonGia columns, and
        /// one row for each non-skipped web row in the order the web shows them, since rows are
        /// matched by position.
        /// </summary>
        public static void SetGiaThau(DataTable dt)
        {
			InternetExplorer internetExplorer = null;
			string host = "muasamcong.mpi.gov.vn:8081/";
			string pathFragment = "/bang_gia_xl";
			foreach (InternetExplorer candidate in new ShellWindows())
			{
				if (candidate.LocationURL.Contains(host) && candidate.LocationURL.Contains(pathFragment))
				{
					internetExplorer = candidate;
					break;
				}
			}
			if (internetExplorer == null)
			{
				throw new Exception("Xin hãy mở trang web 'Mẫu số 18. BẢNG TỔNG HỢP GIÁ DỰ THẦU'");
			}
			HTMLDocument ieDoc = (HTMLDocument) internetExplorer.Document;
			int pageNo = 1;
			IHTMLElement nextBackTable = ieDoc.getElementById("nextBackTable");
			if (nextBackTable != null)
			{
				object links = NewLateBinding.LateGet(nextBackTable, null, "getElementsByTagName", new object[] {"a"}, null, null, null);
				foreach (IHTMLElement link in (IEnumerable) links)
				{
					string href = Conversions.ToString(link.getAttribute("href", 0));
					if (!string.IsNullOrEmpty(href))
					{
						string[] hrefParts = href.Split(new char[] {','});
						if (hrefParts.Length == 4)
						{
							int linkPageNo = int.Parse(hrefParts[2]);
							if (linkPageNo == 1)
							{
								link.click();
								pageNo = linkPageNo;
								break;
							}
						}
					}
				}
			}
			int rowIdx = 0;
			setTable(ieDoc, pageNo, dt, rowIdx);
        }
		/// <summary>
		/// Walks the current page's rows with rowIdx as the matching position in dt and fills the
		/// rows that match. It then recurses to the next page with the advanced index.
		/// </summary>
		private static void setTable(HTMLDocument ieDoc, int pageNo, DataTable dt, int rowIdx)
		{
            double amount = 0.0;
            string unit = "";
            foreach (object row in (IEnumerable) NewLateBinding.LateGet(ieDoc.getElementById("egp_table_works"), null, "Rows", new object[0], null, null, null))
            {
                if (Operators.ConditionalCompareObjectEqual(NewLateBinding.LateGet(NewLateBinding.LateGet(row, null, "ParentElement", new object[0], null, null, null),
                    null, "ClassName", new object[0], null, null, null), "table-th-center", false) ||
                    (NewLateBinding.LateGet(NewLateBinding.LateGet(row, null, "Cells", new object[] { 0 }, null, null, null), null, "outerText", new object[0], null, null, null) != null && NewLateBinding.LateGet(NewLateBinding.LateGet(row, null, "Cells", new object[] { 0 }, null, null, null), null, "outerText", new object[0], null, null, null).ToString().Contains("Tổng hợp giá dự thầu ")))
                { continue; }

                // Only rows with a fifth cell are priced rows and can be filled. Other rows just
                // advance rowIdx.
                if (NewLateBinding.LateGet(row, null, "Cells", new object[] { 4 }, null, null, null) != null)
                {
                    amount = double.Parse(Conversions.ToString(NewLateBinding.LateGet(NewLateBinding.LateGet(row, null, "Cells", new object[] {3}, null, null, null), null, "outerText", new object[0], null, null, null)).Replace(".", "").Replace(",", "."), CultureInfo.InvariantCulture);
                    unit = Conversions.ToString(NewLateBinding.LateGet(NewLateBinding.LateGet(row, null, "Cells", new object[] {4}, null, null, null), null, "outerText", new object[0], null, null, null));

                    // Throws when the web has more priced rows than dt has rows. The message says
                    // the row counts of the unit price table and the website table differ.
                    if (dt.Rows.Count <= rowIdx)
					{ 
						throw new Exception(
							"Số dòng ở 'Bảng đơn giá' với số dòng ở 'BẢNG TỔNG HỢP GIÁ DỰ THẦU' trên website không trùng nhau"); 
					}

					double storedAmount = Conversions.ToDouble(dt.Rows[rowIdx]["Amount"]);
					string storedUnit = Conversions.ToString(dt.Rows[rowIdx]["Unit"]);
                    // A row is filled only when the stored Amount equals the parsed amount exactly
                    // and Unit matches case-sensitively. For page text "1.234,5" the amount is
                    // 1234.5, and the stored value must convert to that same number. A mismatch
                    // skips the row without error.
                    if (storedAmount == amount && Operators.CompareString(storedUnit, unit, false) == 0)
                    {
                        int childCount = Conversions.ToInteger(NewLateBinding.LateGet(
                            NewLateBinding.LateGet(NewLateBinding.LateGet(row, null, "Cells", new object[] {5},
                                null, null, null), null, "Children", new object[0], null, null, null), null,
                            "Length", new object[0], null, null, null));
                        // Goes through the children of cell 5 by index and writes DonGia into each
                        // child whose Type is text, so every text box in that cell gets the same
                        // price.
                        for (int childIdx = 0; childIdx < childCount; childIdx++)
                        {
                            object child = NewLateBinding.LateGet(
                                NewLateBinding.LateGet(row, null, "Cells", new object[] {5}, null, null, null), null,
                                "Children", new object[] {childIdx}, null, null, null);

                            if (Operators.ConditionalCompareObjectEqual(NewLateBinding.LateGet(child, null, "Type",
                                new object[0], null, null, null), "text", false))
                            {
                                NewLateBinding.LateSetComplex(child, null, "Value",
                                    new object[] { dt.Rows[rowIdx]["DonGia"] }, null, null, false, true);
                            }
                        }
                    }
				}

                // Counts every row not skipped above, priced or not, so dt must also hold the
                // unpriced rows. The checked addition throws on overflow.
                rowIdx = checked(rowIdx + 1);
            }
            var nextBackTable = ieDoc.getElementById("nextBackTable");
            // Paging stops once every dt row has been consumed or there is no pager. Otherwise the
            // next page is found as in getTable.
            if (rowIdx < dt.Rows.Count && nextBackTable != null)
            {
	            var links = NewLateBinding.LateGet(nextBackTable, null, "getElementsByTagName", new object[] {"a"}, null,
		            null, null);
	            foreach (IHTMLElement link in (IEnumerable) links)
	            {
		            var href = Conversions.ToString(link.getAttribute("href", 0));
		            if (string.IsNullOrEmpty(href)) continue;
		            var hrefParts = href.Split(',');
		            if (hrefParts.Length != 4) continue;
		            var linkPageNo = int.Parse(hrefParts[2]);
		            if (pageNo >= linkPageNo) continue;
		            link.click();
		            // Continues with the index reached here, so dt rows keep matching web rows
		            // across pages.
		            setTable(ieDoc, linkPageNo, dt, rowIdx);
		            break;
	            }
            }
        }
    }
}
