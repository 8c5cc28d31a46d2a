/*
 * Runs an MDX query on a background thread and turns the XML result into a C1FlexGrid layout
 * document in memory. LoadDataAsync packs the form, id, grid and query into ParamsForThread,
 * records the thread in SimpleThreadQueue.Instance.Tredovi under the id and starts it. The worker
 * builds a connection string, calls the stream-returning LoadData, stores the stream in the
 * query's Result and passes id, query and any error text to the form's public FastPreviewInvoke
 * method by reflection. The worker then removes its id from Tredovi, always under a lock on that
 * dictionary. ThreadAbortException is caught so that a running load can be aborted.
 */
using Microsoft.AnalysisServices.AdomdClient;
using System;
using System.IO;
using System.Text;
using System.Windows.Forms;

using System.Collections.Generic;
using System.Xml;
using System.Threading;
using C1.Win.C1FlexGrid;
using System.Reflection;
using System.Xml.Xsl;
using System.Data;

namespace GarroTix.WinForms
{
    public sealed class FastLoader
    {
        #region inner class
        /// <summary>
        /// Carries the worker's inputs, and Error carries a query failure message back to the form.
        /// </summary>
        public class ParamsForThread
        {
            public Form Form;
            public Guid GID;
            public C1.Win.C1FlexGrid.C1FlexGrid Grid;
            public ISimpleQuery Query;
            public string Error;
            public IAsyncResult Result;


            public ParamsForThread(Form f, Guid gid, C1.Win.C1FlexGrid.C1FlexGrid g, ISimpleQuery query)
            {
                Form = f;
                GID = gid;
                Grid = g;
                Query = query;
            }
        }
        #endregion
        #region Delegates
        public delegate void FastLoadDelegate(ParamsForThread p);
        public delegate void FastLoadErrorDelegate(Guid id);
        public delegate void GridReadXml(MemoryStream ms);
        #endregion

        /// <summary>
        /// Adding to Tredovi throws when the id is already present; that error goes to the general
        /// catch and no thread is started.
        /// </summary>
        public static void LoadDataAsync(Form frm, Guid gid, C1.Win.C1FlexGrid.C1FlexGrid g, ISimpleQuery query)
        {
            try
            {
                ParamsForThread p = new ParamsForThread(frm, gid, g, query);
                Thread t = new Thread(LoadData);
                t.Name = string.Format("Fast preview {0}", gid);
                // The thread is registered before it starts so the removal at the end of the
                // worker always finds its own entry.
                lock (SimpleThreadQueue.Instance.Tredovi)
                    SimpleThreadQueue.Instance.Tredovi.Add(gid, t);
                t.Start(p);
            }
            catch (ThreadAbortException) { /* Faster Loader Stop */}
            catch (Exception ex)
            {
                GarroTix.Utility.Ostalo.E(ex);
            }
        }

        private static void frm_FormClosed(object sender, FormClosedEventArgs e)
        {
        }

        /// <summary>
        /// Entry point of the worker thread, which receives a ParamsForThread as the object
        /// argument.
        /// </summary>
        public static void LoadData(object o)
        {
            ParamsForThread p = (ParamsForThread)o;
            string connString;
            MethodInfo m;
            try
            {
                // A query that carries its connection's string (the user it was connected with)
                // is run on it as it is, as an Oracle server's always is.
                if (p.Query.ServerType == "ORACLE" || !string.IsNullOrEmpty(p.Query.ConnectionString))
                    connString = p.Query.ConnectionString;
                else
                    connString = "Provider=MSOLAP; Data Source=" + p.Query.Server + ";Initial Catalog=" + p.Query.Database + ";Persist Security Info=False;";
                // Result is null when the query fails, and Error then holds its message.
                p.Query.Result = LoadData(connString, p.Query.MDX, p);
                // The callback is skipped once the form is closing or has no window handle yet.
                if (p.Form.IsDisposed == false && p.Form.Disposing == false && p.Form.IsHandleCreated == true)
                {
                    // The method is found by name, so the form must declare a public
                    // FastPreviewInvoke taking a Guid, the query and a string; it runs on this
                    // worker thread, not the UI thread. A missing method gives a null reference
                    // that the general catch receives.
                    m = p.Form.GetType().GetMethod("FastPreviewInvoke");
                    m.Invoke(p.Form, new object[] { p.GID, p.Query, p.Error });
                }
            }
            catch (ThreadAbortException) {/* Thread Aborted, no problem. */ }
            catch (Exception ex)
            {
                GarroTix.Utility.Ostalo.E(ex);
            }
            // Reached after a normal finish or a handled exception, so the id is freed for a later
            // load.
            lock (SimpleThreadQueue.Instance.Tredovi)
            {
                if (SimpleThreadQueue.Instance.Tredovi.ContainsKey(p.GID))
                    SimpleThreadQueue.Instance.Tredovi.Remove(p.GID);
            }
        }

        /// <summary>
        /// Returns the transformed stream rewound to position 0 for the caller to read, or null
        /// when the command fails. The reader and connection are closed in finally on every path,
        /// including that early return.
        /// </summary>
        public static MemoryStream LoadData(String connectionString, String mdx, ParamsForThread p)
        {
            MemoryStream ms = new MemoryStream();
            XmlReader reader = null;
            AdomdConnection conn = null;

            try
            {
                //Fetch the data and store it in an XmlReader.
                conn = new AdomdConnection(connectionString);
                conn.Open();
                AdomdCommand cmd = new AdomdCommand(mdx, conn);
                try
                {
                    reader = cmd.ExecuteXmlReader();
                }
                catch (ThreadAbortException) { /* Compare stopt. */ }
                catch (Exception e)
                {
                    // p may be null, in which case the failure leaves no message.
                    if (p != null)
                        p.Error = e.Message;
                    return null;
                }

                //Create a new XslCompiledTransform Object.
                XslCompiledTransform xslt = new XslCompiledTransform();

                // Maps the XMLA multidimensional result to grid XML. Axis0 tuples become data
                // columns, Axis1 tuples become data rows, and the hierarchy counts of Axis1 and
                // Axis0 give the fixed columns and rows. A cell goes to row floor(CellOrdinal /
                // dataCols) and column CellOrdinal mod dataCols, offset by the fixed counts; with
                // 4 data columns, 2 fixed rows and 1 fixed column, ordinal 9 lands at "4,2". With
                // no Axis1 tuples, the row count is fixedRows plus cells / dataCols. Data holds
                // the formatted value and UserData the raw value.
                string xsltcontent =
@"<?xml version=""1.0"" encoding=""utf-8""?>
<xsl:stylesheet xmlns:xsl=""http://www.w3.org/1999/XSL/Transform"" xmlns:msxsl=""urn:schemas-microsoft-com:xslt"" xmlns:xa=""urn:schemas-microsoft-com:xml-analysis:mddataset"" version=""1.0"">

  <xsl:output method=""xml""  />

  <xsl:variable name=""varFixedCols"" select=""count(//xa:OlapInfo/xa:AxesInfo/xa:AxisInfo[@name='Axis1']/xa:HierarchyInfo)"" />
  <xsl:variable name=""varFixedRows"" select=""count(//xa:OlapInfo/xa:AxesInfo/xa:AxisInfo[@name='Axis0']/xa:HierarchyInfo)"" />
  <xsl:variable name=""varDataCols"" select=""count(//xa:Axes/xa:Axis[@name='Axis0']/xa:Tuples/xa:Tuple)"" />
  <xsl:variable name=""varDataRows"" select=""count(//xa:Axes/xa:Axis[@name='Axis1']/xa:Tuples/xa:Tuple)"" />
  <xsl:variable name=""varTotalCols"" select=""$varFixedCols + $varDataCols"" />
  <xsl:variable name=""varTotalRows"" select=""$varFixedRows + $varDataRows""/>
  
  



  <!-- Root -->
  <xsl:template match=""/"">

    <C1FlexGrid version=""*"">
      <Control>
        <VisualStyle>Office2007Blue</VisualStyle>
        <AllowMerging>FixedOnly</AllowMerging>
      </Control>
      <ColumnInfo>
        <Count>
          <xsl:value-of select=""$varTotalCols"" />
        </Count>
        <Fixed>
          <xsl:value-of select=""$varFixedCols"" />
        </Fixed>
        <DefaultSize>145</DefaultSize>
      </ColumnInfo>
      <xsl:call-template name=""Columns""/>
      <RowInfo>
        <Count>
          <xsl:choose>
            <xsl:when test=""$varDataRows=0"">
              <xsl:value-of select=""$varFixedRows + (count(//xa:CellData/xa:Cell) div $varDataCols)"" />
            </xsl:when>
            <xsl:otherwise>
              <xsl:value-of select=""$varTotalRows"" />
            </xsl:otherwise>
          </xsl:choose>
        </Count>
        <Fixed>
          <xsl:value-of select=""$varFixedRows"" />
        </Fixed>
      </RowInfo>
      <xsl:call-template name=""Rows""/>
      <Cells>
        <xsl:apply-templates select=""//xa:Axes/xa:Axis[@name='Axis0']/xa:Tuples/xa:Tuple"" />
        <xsl:apply-templates select=""//xa:Axes/xa:Axis[@name='Axis1']/xa:Tuples/xa:Tuple"" />
        <xsl:apply-templates select=""//xa:CellData"" />
      </Cells>

    </C1FlexGrid>
  </xsl:template>

  <xsl:template name=""Columns"">
    <Columns>
      <xsl:for-each select=""//xa:OlapInfo/xa:AxesInfo/xa:AxisInfo[@name='Axis1']/xa:HierarchyInfo"">
        <Column>
          <xsl:attribute name=""index""><xsl:value-of select=""position()-1"" /></xsl:attribute>
          <Name>Column_<xsl:value-of select=""position()-1"" /></Name>
          <AllowMerging>True</AllowMerging>
        </Column>
      </xsl:for-each>
      <xsl:for-each select=""//xa:Axes/xa:Axis[@name='Axis0']/xa:Tuples/xa:Tuple"">
        <Column>
          <xsl:attribute name=""index""><xsl:value-of select=""position()-1 + $varFixedCols"" /></xsl:attribute>
          <Name>Column_<xsl:value-of select=""position()-1 + $varFixedCols"" /></Name>
          <AllowMerging>True</AllowMerging>
        </Column>
      </xsl:for-each>
    </Columns>
  </xsl:template>


  <xsl:template name=""fixed_row"">
    <xsl:param name=""i"" select=""0""/>
    <Row>
      <xsl:attribute name=""index""><xsl:value-of select=""$i"" /></xsl:attribute>
      <AllowMerging>True</AllowMerging>
    </Row>

    <xsl:if test=""$i &lt; $varFixedRows"">
      <xsl:call-template name=""fixed_row"">
        <xsl:with-param name=""i""><xsl:value-of select=""$i+1""/></xsl:with-param>
      </xsl:call-template>
    </xsl:if>
  </xsl:template>

  <xsl:template name=""Rows"">
    <Rows>
      <xsl:choose>
        <xsl:when test=""$varDataRows=0"">
          <xsl:call-template name=""fixed_row""/>
        </xsl:when>
        <xsl:otherwise>
          <xsl:for-each select=""//xa:Axes/xa:Axis[@name='Axis1']/xa:Tuples/xa:Tuple"">
            <Row>
              <xsl:attribute name=""index""><xsl:value-of select=""position()-1"" /></xsl:attribute>
              <AllowMerging>True</AllowMerging>
            </Row>
          </xsl:for-each>
        </xsl:otherwise>
      </xsl:choose>

    </Rows>
  </xsl:template>

  <xsl:template match=""xa:CellData"">
    <xsl:apply-templates select=""xa:Cell"" />
  </xsl:template>

  <xsl:template match=""xa:Cell"">
    <xsl:variable name=""varRow"" select=""floor(@CellOrdinal div $varDataCols)"" />
    <xsl:variable name=""varCol"" select=""@CellOrdinal mod $varDataCols"" />
    <Cell>
      <xsl:attribute name=""index""><xsl:value-of select=""$varFixedRows + $varRow"" />,<xsl:value-of select=""$varFixedCols + $varCol"" /></xsl:attribute>
      <Data><xsl:value-of select=""xa:FmtValue""/></Data>
      <UserData><xsl:value-of select=""xa:Value""/></UserData>
    </Cell>
  </xsl:template>


  <!-- column and row headers -->

  <!-- COLUMN HEADERS -->
  <xsl:template match=""//xa:Axes/xa:Axis[@name='Axis0']/xa:Tuples/xa:Tuple"">
    <xsl:call-template name=""Axis0Tuples"">
      <xsl:with-param name=""varColumnNumber"" select=""$varFixedCols + (position()-1)"" />
    </xsl:call-template>
  </xsl:template>

  <xsl:template name=""Axis0Tuples"">
    <xsl:param name=""varColumnNumber"">0</xsl:param>

    <xsl:for-each select=""xa:Member"">
      <Cell>
        <xsl:attribute name=""index""><xsl:value-of select=""position()-1"" />,<xsl:value-of select=""$varColumnNumber"" /></xsl:attribute>
        <Data><xsl:value-of select=""xa:Caption""/></Data>
        <UserData><xsl:value-of select=""@Hierarchy""/>;<xsl:value-of select=""xa:UName""/></UserData>
      </Cell>
    </xsl:for-each>

  </xsl:template>


  <!-- ROW HEADERS -->
  <xsl:template match=""xa:Axes/xa:Axis[@name='Axis1']/xa:Tuples/xa:Tuple"">
    <xsl:call-template name=""Axis1Tuples"">
      <xsl:with-param name=""varRowNumber"" select=""$varFixedRows + (position()-1)"" />
    </xsl:call-template>
  </xsl:template>

  <xsl:template name=""Axis1Tuples"">
    <xsl:param name=""varRowNumber"">0</xsl:param>

    <xsl:for-each select=""xa:Member"">
      <Cell>
        <xsl:attribute name=""index""><xsl:value-of select=""$varRowNumber"" />,<xsl:value-of select=""position()-1"" /></xsl:attribute>
        <Data><xsl:value-of select=""xa:Caption""/></Data>
        <UserData><xsl:value-of select=""@Hierarchy""/>;<xsl:value-of select=""xa:UName""/></UserData>
      </Cell>
    </xsl:for-each>

  </xsl:template>




</xsl:stylesheet>

";
                // Czytam u MemoryStream. 
                byte[] bs = Encoding.UTF8.GetBytes(xsltcontent);
                // The stylesheet text is loaded through a stream because XslCompiledTransform.Load
                // takes a reader, not a string.
                MemoryStream msx = new MemoryStream(bs);
                // U postavio XLST file za transformaciju.
                xslt.Load(new XmlTextReader(msx));
                // Xsl->XML->GridRead.
                xslt.Transform(reader, null, ms);

                //Reset the stream position to the start.
                ms.Seek(0, SeekOrigin.Begin);
                
            }
            catch (ThreadAbortException) { /* Stop fetch data. */ }
            catch (Exception e)
            {
                // A transform or connection failure is handed to this handler, and the stream is
                // still returned, possibly empty.
                GarroTix.Utility.Ostalo.E(e);
            }
            finally
            {
                if (reader != null)
                    reader.Close();
                if (conn != null)
                    conn.Close();
            }

            return ms;
        }
    }
}
