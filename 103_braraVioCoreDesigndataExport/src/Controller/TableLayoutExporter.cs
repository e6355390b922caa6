/*
 * Copies the table layouts of a source application into a design database as LayoutFrame rows,
 * each with its form controls and list columns. ExecuteAsync walks the layouts and passes each one
 * to ExportTableLayoutAsync. That method builds the frame, clears its old child element rows,
 * links the controlling table descriptor and loads the title translations. It then saves the frame
 * and exports its controls and columns. Frames in the target whose ids match no exported layout
 * are deleted at the end. Each form control goes through a type switch to a parser that reuses the
 * stored element with the same id or resolves a new one, then applies the shared body, size, font,
 * symbol and translation steps. Raw SQL commands run on the context's own connection: helpers open
 * it only when it is closed and close only what they opened.
 */
namespace braraVio.Core.DesigndataExport.Controller;

using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.Entity;
using System.Data.Entity.Infrastructure;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading.Tasks;
using Autofac;
using log4net;
using braraVio.Common.ComponentModel;
using braraVio.Common.Contracts.ComponentModel;
using braraVio.Common.Contracts.Messaging;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.Common.Interop;
using braraVio.Core.DesigndataExport.Extensions;
using braraVio.Core.Interop.Extensions;
using braraVio.Core.MetadataExport.Controller;
using braraVio.Data.Common.Entity;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Shared;
using braraVio.Desktop.Design.Contracts;
using braraVio.Desktop.Design.Data;
using braraVio.Desktop.Design.Data.Model;
using braraVio.Interop.Data;
using braraVio.Interop.DbServer;
using braraVio.Metadata.Contracts;
using braraVio.Metadata.Entity;

public class TableLayoutExporter : ExporterBase2
{
    private static readonly ILog _logger = LoggerExtensions.Logger(typeof(TableLayoutExporter));

    /// <summary>
    /// Maps the three-letter column names of the legacy [dbo].[Translations] table to the culture
    /// names given to new Translation objects. The translation readers only loop over these same
    /// three keys, so every lookup finds an entry.
    /// </summary>
    private static readonly IDictionary<string, string> _languages =
        new Dictionary<string, string>
    {
       {"deu", "de-DE"},
       {"eng", "en-US"},
       {"fra", "fr-FR"},
    };

    /// <summary>
    /// The base class receives the target connection string and the application's database.
    /// SourceApplication supplies the layouts that ExecuteAsync walks.
    /// </summary>
    public TableLayoutExporter(string targetConnectionString, Application application)
        : base(targetConnectionString, application.Database)
    {
        SourceApplication = application;
    }

    public Application SourceApplication { get; }

    /// <summary>
    /// Runs the whole export and returns true once every layout is done; any failure is rethrown
    /// instead of returning false. Example: the target holds frames A, B, C, D and E, and the
    /// application has three layouts that map to A, B and a new frame F. The list of ids ends up as
    /// C, D, E, and those three frames are deleted.
    /// </summary>
    public async Task<bool> ExecuteAsync()
    {
        int count = 0;
        int total = SourceApplication.TableLayouts.Count;
        OnNotifyEntityExecuting(typeof(ILayoutFrame), null, total);

        try
        {
            using var context = new braraVio.Desktop.Design.Data.DesignDataContext(ConnectionString);

            // With automatic change detection and save-time validation turned off, edits to
            // tracked entities are not picked up or validated by the context on its own. This
            // speeds up the many inserts, but it means the per-entity SaveAsync calls must persist
            // their own data.
            context.Configuration.AutoDetectChangesEnabled = false;
            context.Configuration.ValidateOnSaveEnabled = false;

            // Takes a snapshot of the frame ids that exist before the export. Any id still in the
            // list after the loop belongs to a frame with no matching layout.
            List<Guid> existingFrames = context.Frames.Select(s => s.ObjectId).ToList();

            foreach (TableLayout ksLayout in SourceApplication.TableLayouts.Cast<TableLayout>())
            {
                Guid objectId = await ExportTableLayoutAsync(ksLayout, context);

                // Remove only returns false for a frame created in this run, so new frames need no
                // special case.
                existingFrames.Remove(objectId);

                OnNotifyProgress(++count, total);

                // The layout's COM wrapper is released only after its export and progress report
                // are finished.
                ksLayout.ReleaseIfComObject();
            }

            // Skips opening a connection when no stale frames are left.
            if (existingFrames.Any())
            {
                await DeleteExistingFramesAsync(existingFrames, context);
            }
        }
        catch (DbUpdateException)
        {
            throw;
        }
        catch (Exception ex)
        {
            _logger.Error(ex);
            throw;
        }

        // Reached only when every layout has been exported, so count equals the number of layouts
        // processed.
        OnNotifyEntityExecuted(typeof(ILayoutFrame), null, count);

        return true;
    }

    /// <summary>
    /// Deletes every LayoutElements row whose ParentObjectId is the frame, so the elements can be
    /// written again from the legacy layout. Rows parented by those elements do not match this
    /// WHERE clause. The frame id is sent as a brace-free string. The connection is closed
    /// afterwards only if this method opened it, so an open connection belonging to the caller
    /// stays open.
    /// </summary>
    private static async Task ClearExistingFrameAsync(
        Guid frameObjectId,
        DesignDataContext context)
    {
        bool mustCloseConnection = false;

        try
        {
            DbCommand command = context.Database.Connection.CreateCommand();
            command.CommandType = CommandType.Text;
            command.CommandText =
                "DELETE " +
                "FROM [org].[LayoutElements] " +
                "WHERE [ParentObjectId] = @p1";

            command.Parameters.Add(
                new SqlParameter("@p1", frameObjectId.ToStringWithoutBraces()));

            if (context.Database.Connection.State != ConnectionState.Open)
            {
                mustCloseConnection = true;
                await context.Database.Connection.OpenAsync();
            }

            await command.ExecuteNonQueryAsync();
        }
        finally
        {
            if (mustCloseConnection) context.Database.Connection.Close();
        }
    }

    /// <summary>
    /// Deletes one LayoutFrames row by its ObjectId. It uses the same rule as
    /// ClearExistingFrameAsync of closing the connection only when this method opened it.
    /// </summary>
    private async Task DeleteExistingFrameAsync(
        Guid frameObjectId,
        DesignDataContext context)
    {
        bool mustCloseConnection = false;

        try
        {
            DbCommand command = context.Database.Connection.CreateCommand();
            command.CommandType = CommandType.Text;
            command.CommandText =
                "DELETE " +
                "FROM [org].[LayoutFrames] " +
                "WHERE [ObjectId] = @p1";

            command.Parameters.Add(
                new SqlParameter("@p1", frameObjectId.ToStringWithoutBraces()));

            if (context.Database.Connection.State != ConnectionState.Open)
            {
                mustCloseConnection = true;
                await context.Database.Connection.OpenAsync();
            }

            await command.ExecuteNonQueryAsync();
        }
        finally
        {
            if (mustCloseConnection) context.Database.Connection.Close();
        }
    }

    /// <summary>
    /// Deletes several frames with one prepared command and one round trip per id. The parameter
    /// starts with a placeholder value that is replaced before each execution. An empty list only
    /// opens and closes the connection, which is why ExecuteAsync checks Any first.
    /// </summary>
    private static async Task DeleteExistingFramesAsync(
        List<Guid> existingFrames,
        DesignDataContext context)
    {
        bool mustCloseConnection = false;

        try
        {
            DbCommand command = context.Database.Connection.CreateCommand();
            command.CommandType = CommandType.Text;
            command.CommandText =
                "DELETE " +
                "FROM [org].[LayoutFrames] " +
                "WHERE [ObjectId] = @p1";

            command.Parameters.Add(
                new SqlParameter("@p1", ""));

            if (context.Database.Connection.State != ConnectionState.Open)
            {
                mustCloseConnection = true;
                await context.Database.Connection.OpenAsync();
            }

            foreach (Guid frameObjectId in existingFrames)
            {
                command.Parameters[0].Value = frameObjectId.ToStringWithoutBraces();

                await command.ExecuteNonQueryAsync();
            }
        }
        finally
        {
            if (mustCloseConnection) context.Database.Connection.Close();
        }
    }

    /// <summary>
    /// Exports one legacy layout and returns the ObjectId of the saved frame. The order is fixed:
    /// clear the old elements, link the table, load the title translations, save the frame, and
    /// then export the controls and columns under it.
    /// </summary>
    public async Task<Guid> ExportTableLayoutAsync(TableLayout ksLayout, DesignDataContext context)
    {
        LayoutFrame ngFrame = ksLayout.FromKeyStorage(Scope);

        try
        {
            // The connection is opened without checking its state first, and
            // DbConnection.OpenAsync throws on a connection that is already open, so it must be
            // closed on entry. While it stays open, the helpers below find it open and leave it
            // open, and their raw commands and EF queries share this one connection until the
            // finally block closes it.
            await context.Database.Connection.OpenAsync();

            string caption = ksLayout.DisplayName;
            OnSubProgressControl(ProgressControlAction.Start, caption);

            // _Oid must be 8 units (two bytes each), or an ArgumentException is thrown. The same
            // legacy id always yields the same Guid, so a rerun finds the rows written earlier.
            Guid objectId = new Guid(ksLayout._Oid.OidBytes());

            // FindAsync checks the tracked entities first and then the database. A frame found
            // there already has element rows from an earlier run, and they are removed before the
            // new ones are written.
            if (await context.Frames.FindAsync(objectId) != null)
            {
                /*
                 * The frame exists.
                 *
                 * We need to delete all of its child elements.
                 */

                await ClearExistingFrameAsync(objectId, context);
            }

            // A layout with no table, or a table with an empty Oid, keeps the frame's current
            // descriptor and skips the metadata lookup.
            if (!string.IsNullOrEmpty(ksLayout.Table?.Oid))
            {
                /*
                 * Set the 'ControllingTableDescriptor'.
                 * Try to find the table in the current metadata context.
                 */

                Guid tableObjectId = ksLayout.Table.ObjectId();

                // The descriptor is looked up in the current metadata context through the service
                // locator, not in the design context.
                ITableDescriptor tableDescriptor =
                    ComponentFactory
                        .GetService<IMetadataContext>()
                        .TableDescriptors
                        .Find(tableObjectId);

                // A missing descriptor only produces a warning message. The frame keeps whatever
                // descriptor it already had, and the export goes on.
                if (tableDescriptor == null)
                {
                    /* ERROR: The TableDescriptor was not found. */

                    await ComponentFactory.CurrentScope.Resolve<IMessageDispatcher>()
                         .PublishAsync(
                            $"TableDescriptor '{ksLayout.Table.Name}' not found",
                            MessagePrecedence.Warning);
                }
                else
                {
                    // The descriptor is replaced only when the frame has none or points to a
                    // different table, so an unchanged link is left as it is.
                    if ((ngFrame.TableDescriptor == null) ||
                        (ngFrame.TableObjectId != tableObjectId))
                    {
                        ngFrame.TableDescriptor = tableDescriptor;
                    }
                }
            }

            // Title translations are set before the frame is saved, so the saved frame carries the
            // title ids.
            await ExportFrameTranslationsAsync(
                context, ngFrame, ksLayout.TitleExpression());
          
            // The frame is saved before its children, which are then saved one at a time with the
            // frame's ObjectId as their parent.
            await ngFrame.SaveAsync(context);

            await ExportControlsAsync(ksLayout, ngFrame, context);
            await ExportListColumnsAsync(ksLayout, ngFrame, context);

            OnSubProgressControl(ProgressControlAction.Stop, caption);

            // ExecuteAsync removes this id from its list of stale frames.
            return ngFrame.ObjectId;
        }
        catch
        {
            // This method begins no transaction itself, so the rollback only affects one that is
            // already active on the context.
            context.Database.CurrentTransaction?.Rollback();
            throw;
        }
        finally
        {
            // Closing the connection here lets the next layout's OpenAsync succeed. The
            // transaction, if any, is disposed afterwards.
            context.Database.Connection.Close();
            context.Database.CurrentTransaction?.Dispose();
        }
    }

    /// <summary>
    /// Exports the layout's list columns in order. Items that are not ListColumn are skipped
    /// without a progress step, so the count can end below total. Each column is saved on its own
    /// with SaveAsync, and no SaveChangesAsync runs here.
    /// </summary>
    private async Task ExportListColumnsAsync(
        TableLayout ksLayout,
        LayoutFrame parent,
        DesignDataContext context)
    {
        int total = ksLayout.ListColumns.Count;
        int count = 0;

        OnSubProgressControl(
            ProgressControlAction.Start, Resources.Properties.Resources.Header_ListColumns, total);

        foreach (object item in ksLayout.ListColumns)
        {
            if (item is ListColumn ksElement)
            {
                // ParseListColumn throws rather than returning null on a failure, so an error here
                // ends the whole layout export.
                LayoutColumn column = ParseListColumn(parent.ObjectId, ksElement, context);

                if (column != null)
                {
                    /* FINALLY, set the element's parent. */
                    parent.Add(column, ksElement.ItemIndex);

                    // Unlike the element translations, only emptiness is checked here.
                    // ParseHeaderTranslationsGroup extracts the identifier itself.
                    if (!string.IsNullOrEmpty(column.HeaderExpression))
                    {
                        /* Translation group (Design-time), e.g. 'translations.L123' */

                        ParseHeaderTranslationsGroup(
                            context, column, column.HeaderExpression);
                    }

                    /*
                     * NOTE:
                     *
                     * This is done in advance, to guarantee that
                     * the DataboundElement gets the same KeyValue
                     * as the Serializer would determine.
                     *
                     * This also gives us the chance to perform
                     * detailed error handling.
                     */
                    await column.SaveAsync(context);
                }

                OnNotifySubProgress(++count, total);

                ksElement.ReleaseIfComObject();
            }
        }

        OnSubProgressControl(
            ProgressControlAction.Stop);
    }

    /// <summary>
    /// Exports the form controls inside Task.Run. Each control is parsed, attached to the frame at
    /// its ItemIndex and saved. A final SaveChangesAsync then commits anything still pending in the
    /// context. Items that are not FormControl are skipped without a progress step.
    /// </summary>
    private async Task ExportControlsAsync(
        TableLayout ksLayout,
        LayoutFrame parent,
        DesignDataContext context)
    {
        int total = ksLayout.FormControls.Count;
        int count = 0;

        OnSubProgressControl(
            ProgressControlAction.Start, Resources.Properties.Resources.Header_FormControls, total);

        await Task.Run(async () =>
        {
            foreach (object item in ksLayout.FormControls)
            {
                if (item is FormControl ksElement)
                {
                    // The parse task is waited on with Result inside the pool thread. Any
                    // exception it throws therefore arrives wrapped in an AggregateException.
                    LayoutElement control = ParseFormControl(
                        parent.ObjectId, ksElement, context).Result;

                    // A null result means the control's type has no parser, or a parser that
                    // swallows its errors already logged a warning. The item is still counted in
                    // the progress.
                    if (control != null)
                    {
                        /* FINALLY, set the element's parent. */
                        parent.Add(control, ksElement.ItemIndex);

                        /*
                         * NOTE:
                         *
                         * This is done in advance, to guarantee that
                         * the DataboundElement gets the same KeyValue
                         * as the Serializer would determine.
                         *
                         * This also gives us the chance to perform
                         * detailed error handling.
                         */
                        await control.SaveAsync(context);
                    }

                    OnNotifySubProgress(++count, total);

                    ksElement.ReleaseIfComObject();
                }
            }

            await context.SaveChangesAsync();

        });

        OnSubProgressControl(
            ProgressControlAction.Stop);
    }

    /// <summary>
    /// Every element parser follows the same pattern. It derives the id from the legacy Oid and
    /// reuses the stored element with that id. If none exists, or the stored one has a different
    /// type (the as cast gives null), it resolves a new instance with the id as its first
    /// constructor argument. Then it sets the parent and runs the shared parsers. Here the icon may
    /// also set a stretch mode, and Is3D is the inverse of the legacy Flat flag.
    /// </summary>
    public LayoutElement ParseActionButton(
        Guid parentObjectId, FormControl formControl, DesignDataContext context)
    {
        Guid objectId = new Guid(formControl._Oid.OidBytes());

        try
        {
            var control = context.Elements
                .FirstOrDefault(p => p.ObjectId == objectId) as ActionButton;

            if (control == null)
            {
                control = Scope.Resolve<IActionButton>(
                    new PositionalParameter(0, objectId)) as ActionButton;
            }

            control.ParentObjectId = parentObjectId;

            ParseElementBody(context, control, formControl);
            ParseElementDimensions(control, formControl);
            ParseElementFont(context, control, formControl);
            ParseSymbol(context, control, formControl, true);

            control.Is3D = !formControl.Flat;
            control.Macro = formControl.MacroName;
            control.Text = formControl.Text;
            control.UseShortcutKey = formControl.Shortcut;

            return control;
        }
        catch (Exception ex)
        {
            // Failures are logged as warnings with the element id and rethrown, so one bad button
            // stops the layout.
            _logger.Warn(ex,
                $"FAILED on command button element '{objectId.ToStringWithoutBraces()}'");
            throw;
        }
    }

    /// <summary>
    /// Treats an expression or tooltip that starts with "translation" (in any letter case) as a
    /// reference to a legacy translation entry, and loads that entry into the element's design or
    /// tooltip translation group. This runs last in ParseElementBody because it reads the
    /// Expression and TooltipExpression set just before it.
    /// </summary>
    private static void ParseTranslations(DesignDataContext context, LayoutElement element)
    {
        bool hasTranslatedExpression = !string.IsNullOrEmpty(element.Expression) &&
            element.Expression.StartsWith("translation", StringComparison.OrdinalIgnoreCase);
        if (hasTranslatedExpression)
        {
            // ParseLegacyIdentifier turns the full expression into the identifier that the
            // Translations table and the LegacyIdentifier column are keyed by.
            string identifier = ExporterBase2.ParseLegacyIdentifier(element.Expression);

            /* Translation group (Design-time), e.g. 'translations.L123' */
            ParseDesignTranslationsGroup(
                context, element, identifier);
        }

        if (!string.IsNullOrEmpty(element.TooltipExpression) &&
            element.TooltipExpression.StartsWith("translation", StringComparison.OrdinalIgnoreCase))
        {
            string tooltipIdentifier = ExporterBase2.ParseLegacyIdentifier(element.TooltipExpression);

            /* Translation group (Design-time), e.g. 'translations.L123' */
            ParseTooltipTranslationsGroup(
                context, element, tooltipIdentifier);

            // When the element has no translated expression of its own, the same identifier is
            // then also applied to the element's design-time translations.
            if (!hasTranslatedExpression)
            {
                ParseDesignTranslationsGroup(context, element, tooltipIdentifier);
            }
        }
    }

    /// <summary>
    /// Fills the frame's title translations from a title expression. It reuses the
    /// ReferenceObjectId of translations already stored under the same legacy identifier, or
    /// creates a new id. It then applies the legacy row's values, updating a translation whose
    /// IsoLanguage ends with the column name and adding one when none matches. Expressions that are
    /// empty or do not start with "translation" leave the title untouched.
    /// </summary>
    private static async Task ExportFrameTranslationsAsync(
        DesignDataContext context, LayoutFrame frame, string identifier)
    {
        if (string.IsNullOrEmpty(identifier) ||
            !identifier.StartsWith("translation", StringComparison.OrdinalIgnoreCase))
        {
            return;
        }

        identifier = ExporterBase2.ParseLegacyIdentifier(identifier);

        // The query is not materialized, so Any, First and AddGroup each run it against the
        // database again.
        IQueryable<Translation> translations = context.Translations
            .AsNoTracking()
            .Where(p => p.LegacyIdentifier == identifier);

        if (translations.Any())
        {
            // Reusing the stored ReferenceObjectId keeps a rerun from creating a second group for
            // the same identifier.
            frame.TitleObjectId = translations.First().ReferenceObjectId;
            frame.TitleTranslations.Clear();
            frame.TitleTranslations.AddGroup(translations);
        }
        else
        {
            frame.TitleObjectId = Guid.NewGuid();
        }

        using DbCommand command = context.Database.Connection.CreateCommand();
        command.CommandType = CommandType.Text;
        command.CommandText =
            "SELECT [deu], [eng], [fra] " +
            "FROM [dbo].[Translations] " +
            "WHERE [Identifier] = @identifier";
        command.Transaction = context.Database.CurrentTransaction?.UnderlyingTransaction;

        command.Parameters.Add(
            new SqlParameter("@identifier", identifier));

        using DbDataReader reader = await command.ExecuteReaderAsync();

        if (reader.HasRows)
        {
            // Only the first row is read. If several legacy rows share an identifier, the others
            // are ignored.
            await reader.ReadAsync();

            foreach (string language in new[] { "deu", "eng", "fra" })
            {
                int ordinal = reader.GetOrdinal(language);

                // A NULL language column is skipped, so an existing translation for that language
                // keeps its current value.
                if (!reader.IsDBNull(ordinal))
                {
                    string value = reader.GetString(ordinal);

                    ITranslation translation = frame
                        .TitleTranslations
                        .FirstOrDefault(p => p.IsoLanguage.EndsWith(language, StringComparison.OrdinalIgnoreCase));

                    if (translation != null)
                    {
                        /* Update the value of the existing translation. */
                        translation.Value = value;
                    }
                    else
                    {
                        frame.TitleTranslations.AddTranslation(
                            new Translation(_languages[language])
                            {
                                Value = value,
                                LegacyIdentifier = identifier
                            });
                    }
                }
            }
        }
    }

    /// <summary>
    /// Rebuilds an element's design-time translation group from a legacy identifier. An existing
    /// ReferenceObjectId for the identifier is reused, and its group is cleared so that every
    /// language is added again from the legacy row. Otherwise a new group id is created. Only
    /// non-NULL columns produce a translation, so a row with only a German value yields one entry.
    /// </summary>
    private static void ParseDesignTranslationsGroup(
        DesignDataContext context, LayoutElement element, string identifier)
    {
        if (string.IsNullOrEmpty(identifier)) return;

        IQueryable<Translation> translations = context.Translations
            .AsNoTracking()
            .Where(p => p.LegacyIdentifier == identifier);

        if (translations.Any())
        {
            /*
             * Reuse an existing key to prevent naming collisions.
             * Reuse the key and update the values.
             */

            element.TranslationsObjectId = translations.First().ReferenceObjectId;

            element.Translations.Clear();

            // Let the mapping cleanup unused entities later.
        }
        else
        {
            element.TranslationsObjectId = Guid.NewGuid();
        }

        using DbCommand command = context.Database.Connection.CreateCommand();
        command.CommandType = CommandType.Text;
        command.Transaction = context.Database.CurrentTransaction?.UnderlyingTransaction;
        command.CommandText =
            "SELECT [deu], [eng], [fra] " +
            "FROM [dbo].[Translations] " +
            "WHERE [Identifier] = @identifier";
        command.Parameters.Add(new SqlParameter("@identifier", identifier));

        using DbDataReader reader = command.ExecuteReader();

        if (reader.HasRows)
        {
            reader.Read();

            foreach (string language in new[] { "deu", "eng", "fra" })
            {
                int ordinal = reader.GetOrdinal(language);

                if (!reader.IsDBNull(ordinal))
                {
                    element.Translations.AddTranslation(
                        new Translation(element.TranslationsObjectId.Value, _languages[language])
                        {
                            Value = reader.GetString(ordinal),
                            LegacyIdentifier = identifier
                        });
                }
            }
        }
    }

    /// <summary>
    /// Fills a list column's header translations. When translations for the identifier are already
    /// stored, their group id is reused, the stored entries are copied in as they are, and the
    /// method returns without reading the legacy table. Otherwise the column keeps its own header
    /// group id, or gets a new one, and the legacy row's values update or add entries matched by
    /// IsoLanguage suffix.
    /// </summary>
    private static void ParseHeaderTranslationsGroup(
        DesignDataContext context, LayoutColumn column, string identifier)
    {
        // The caller passes the raw header expression, so the identifier is extracted here. No
        // "translation" prefix check is made.
        identifier = ExporterBase2.ParseLegacyIdentifier(identifier);

        if (string.IsNullOrEmpty(identifier)) return;

        IQueryable<Translation> translations = context.Translations
            .AsNoTracking()
            .Where(p => p.LegacyIdentifier == identifier);

        Guid objectId;

        if (translations.Any())
        {
            /*
             * Reuse an existing key to prevent naming collisions.
             */

            column.HeaderTranslationsObjectId = translations.First().ReferenceObjectId;
            column.HeaderTranslations.Clear();

            foreach (Translation translation in translations)
            {
                column.HeaderTranslations.AddTranslation(translation);
            }

            return;
        }

        if (!column.HeaderTranslationsObjectId.HasValue)
        {
            column.HeaderTranslationsObjectId = Guid.NewGuid();
        }

        objectId = column.HeaderTranslationsObjectId.Value;

        using DbCommand command = context.Database.Connection.CreateCommand();
        command.CommandType = CommandType.Text;
        command.CommandText =
            "SELECT [deu], [eng], [fra] " +
            "FROM [dbo].[Translations] " +
            "WHERE [Identifier] = @identifier";
        command.Transaction = context.Database.CurrentTransaction?.UnderlyingTransaction;

        command.Parameters.Add(
            new SqlParameter("@identifier", identifier));

        using DbDataReader reader = command.ExecuteReader();

        if (reader.HasRows)
        {
            reader.Read();

            foreach (string language in new[] { "deu", "eng", "fra" })
            {
                int ordinal = reader.GetOrdinal(language);

                if (!reader.IsDBNull(ordinal))
                {
                    string value = reader.GetString(ordinal);

                    ITranslation translation = column
                        .HeaderTranslations
                        .FirstOrDefault(p => p.IsoLanguage.EndsWith(language, StringComparison.OrdinalIgnoreCase));

                    if (translation != null)
                    {
                        /* Update the value of the existing translation. */
                        translation.Value = value;
                    }
                    else
                    {
                        column.HeaderTranslations.AddTranslation(
                            new Translation(objectId, _languages[language])
                            {
                                Value = value,
                                LegacyIdentifier = identifier
                            });
                    }
                }
            }
        }
    }

    /// <summary>
    /// Rebuilds an element's tooltip translation group. It works the same way as
    /// ParseDesignTranslationsGroup but writes the tooltip group id and collection: an existing
    /// group is reused and cleared, otherwise a new id is created, and one translation is added for
    /// each non-NULL legacy column.
    /// </summary>
    private static void ParseTooltipTranslationsGroup(
        DesignDataContext context, LayoutElement element, string identifier)
    {
        if (string.IsNullOrEmpty(identifier)) return;

        IQueryable<Translation> translations = context.Translations
            .AsNoTracking()
            .Where(p => p.LegacyIdentifier == identifier);

        if (translations.Any())
        {
            /*
             * Reuse an existing key to prevent naming collisions.
             * Reuse the key and update the values.
             */

            element.TooltipTranslationsObjectId = translations.First().ReferenceObjectId;

            element.TooltipTranslations.Clear();

            // Let the mapping cleanup unused entities later.
        }
        else
        {
            element.TooltipTranslationsObjectId = Guid.NewGuid();
        }

        using (DbCommand command = context.Database.Connection.CreateCommand())
        {
            command.CommandType = CommandType.Text;
            command.Transaction = context.Database.CurrentTransaction?.UnderlyingTransaction;
            command.CommandText =
                "SELECT [deu], [eng], [fra] " +
                "FROM [dbo].[Translations] " +
                "WHERE [Identifier] = @identifier";
            command.Parameters.Add(new SqlParameter("@identifier", identifier));

            using DbDataReader reader = command.ExecuteReader();

            if (reader.HasRows)
            {
                reader.Read();

                foreach (string language in new[] { "deu", "eng", "fra" })
                {
                    int ordinal = reader.GetOrdinal(language);

                    if (!reader.IsDBNull(ordinal))
                    {
                        element.TooltipTranslations.AddTranslation(
                            new Translation(element.TooltipTranslationsObjectId.Value, _languages[language])
                            {
                                Value = reader.GetString(ordinal),
                                LegacyIdentifier = identifier
                            });
                    }
                }
            }
        }
    }

    /// <summary>
    /// Parses an ActiveX control. It gets no symbol, and ParseElementBody skips its tooltip and
    /// view-state expressions.
    /// </summary>
    private LayoutElement ParseActiveXElement(
        Guid parentObjectId,FormControl formControl, DesignDataContext context)
    {
        Guid objectId = new Guid(formControl._Oid.OidBytes());

        try
        {
            var control = context.Elements
                .FirstOrDefault(p => p.ObjectId == objectId) as ActiveXElement;

            if (control == null)
            {
                control = Scope.Resolve<IActiveXElement>(
                    new PositionalParameter(0, objectId)) as ActiveXElement;
            }

            control.ParentObjectId = parentObjectId;

            ParseElementBody(context, control, formControl);
            ParseElementDimensions(control, formControl);
            ParseElementFont(context, control, formControl);

            control.Text = formControl.Text;

            // CustomProps is copied only when it is an array. Array.CopyTo throws when its
            // elements cannot be stored in a byte array, and that exception is logged and rethrown
            // below. When CustomProps is not an array, a reused element keeps its earlier bytes.
            if (formControl.CustomProps is Array customProps)
            {
                byte[] buffer = new byte[customProps.Length];
                customProps.CopyTo(buffer, 0);

                control.CustomProperties = buffer;
            }

            return control;
        }
        catch (Exception ex)
        {
            _logger.Warn(ex,
                $"FAILED on ActiveX element '{objectId.ToStringWithoutBraces()}'");
            throw;
        }
    }

    /// <summary>
    /// Parses a border frame. It has no data binding and no symbol, only the shared parts plus the
    /// 3D flag and caption text.
    /// </summary>
    public LayoutElement ParseBorder(
        Guid parentObjectId, FormControl formControl, DesignDataContext context)
    {
        Guid objectId = new Guid(formControl._Oid.OidBytes());

        try
        {
            var control = context.Elements
                .FirstOrDefault(p => p.ObjectId == objectId) as Border;

            if (control == null)
            {
                control = Scope.Resolve<IBorder>(
                    new PositionalParameter(0, objectId)) as Border;
            }

            control.ParentObjectId = parentObjectId;

            ParseElementBody(context, control, formControl);
            ParseElementDimensions(control, formControl);
            ParseElementFont(context, control, formControl);

            control.Is3D = !formControl.Flat;
            control.Text = formControl.Text;

            return control;
        }
        catch (Exception ex)
        {
            _logger.Warn(ex,
                $"FAILED on border element '{objectId.ToStringWithoutBraces()}'");
            throw;
        }
    }

    /// <summary>
    /// Parses a check box. ParseDataBinding only warns when the field descriptor is missing; the
    /// next steps still assign FieldObjectId from the control.
    /// </summary>
    public LayoutElement ParseCheckbox(
        Guid parentObjectId, FormControl formControl, DesignDataContext context)
    {
        Guid objectId = new Guid(formControl._Oid.OidBytes());

        try
        {
            var control = context.Elements
                .FirstOrDefault(p => p.ObjectId == objectId) as Checkbox;

            if (control == null)
            {
                control = Scope.Resolve<ICheckBox>(
                    new PositionalParameter(0, objectId)) as Checkbox;
            }

            control.ParentObjectId = parentObjectId;

            ParseElementBody(context, control, formControl);
            ParseElementDimensions(control, formControl);
            ParseElementFont(context, control, formControl);
            ParseDataBinding(context, control, formControl);

            control.FieldObjectId = formControl.FieldObjectId();
            control.Is3D = !formControl.Flat;
            control.Text = formControl.Text;
            control.UseShortcutKey = formControl.Shortcut;

            return control;
        }
        catch (Exception ex)
        {
            _logger.Warn(ex,
                $"FAILED on check box element '{objectId.ToStringWithoutBraces()}'");
            throw;
        }
    }

    /// <summary>
    /// Binds a data element to its field when the legacy control has one. The field id is set only
    /// if a FieldDescriptor with that key exists in the context. Otherwise a warning is logged and
    /// a message is published without being awaited. Any exception is logged as an error and
    /// swallowed, so a binding problem never stops the export.
    /// </summary>
    private static void ParseDataBinding(
        System.Data.Entity.DbContext context, DataboundElement element, FormControl formControl)
    {
        try
        {
            if (formControl.Field != null)
            {
                Guid? fieldObjectId = formControl.FieldObjectId();

                FieldDescriptor fieldDescriptor =
                    context.Set<FieldDescriptor>()
                        .Find(fieldObjectId);

                if (fieldDescriptor == null)
                {
                    _logger.Warn($"Field '{fieldObjectId}' not found");

                    ComponentFactory
                        .CurrentScope
                            .Resolve<IMessageDispatcher>()
                                .PublishAsync(
                                     string.Format(Resources.Properties.Resources.Warning_FieldDescriptorIsMissing1, formControl.Field.Name),
                                     MessagePrecedence.Warning);
                }
                else
                {
                    element.FieldObjectId = fieldObjectId;
                }
            }
        }
        catch (Exception ex)
        {
            _logger.Error(
                ex, $"ParseDataBinding FAILED on '{element.ObjectId}' [{element.Name}] "
                +   $"of type {element.GetType().Name}");
        }
    }

    /// <summary>
    /// Parses a date, time or combined picker. The legacy control type selects the mode, and any
    /// other type throws InvalidOperationException, which is logged and rethrown. ParseFormControl
    /// only sends the three picker types here.
    /// </summary>
    public LayoutElement ParseDateTimeControl(
        Guid parentObjectId, FormControl formControl, DesignDataContext context)
    {
        Guid objectId = new Guid(formControl._Oid.OidBytes());

        try
        {
            var control =
                context.Elements
                    .FirstOrDefault(p => p.ObjectId == objectId) as DateTimeSelector;

            if (control == null)
            {
                control = Scope.Resolve<IDateTimeSelector>(
                    new PositionalParameter(0, objectId)) as DateTimeSelector;
            }

            control.ParentObjectId = parentObjectId;

            ParseElementBody(context, control, formControl);
            ParseElementDimensions(control, formControl);
            ParseElementFont(context, control, formControl);

            switch (formControl.Type)
            {
                case OrgDataControlTypesEnum.OrgDataControlTypesEnumOrgDatePicker:
                    control.Mode = braraVio.Design.Contracts.ComponentModel.DateTimeMode.Date;
                    break;

                case OrgDataControlTypesEnum.OrgDataControlTypesEnumOrgTimePicker:
                    control.Mode = braraVio.Design.Contracts.ComponentModel.DateTimeMode.Time;
                    break;

                case OrgDataControlTypesEnum.OrgDataControlTypesEnumOrgDateTimePicker:
                    control.Mode = braraVio.Design.Contracts.ComponentModel.DateTimeMode.DateTime;
                    break;

                default:
                    throw new InvalidOperationException();
            }

            return control;
        }
        catch (Exception ex)
        {
            _logger.Warn(ex,
                $"FAILED on date/time element '{objectId.ToStringWithoutBraces()}'");

            throw;
        }
    }

    /// <summary>
    /// Parses a form-type control into a document element. The image list may set the stretch mode.
    /// The single icon is then applied with stretching disabled, so it does not overwrite the mode
    /// set from the list.
    /// </summary>
    public LayoutElement ParseDocument(Guid parentObjectId, FormControl formControl,
        DesignDataContext context)
    {
        Guid objectId = new Guid(formControl._Oid.OidBytes());

        try
        {
            var control =
                context.Elements
                    .FirstOrDefault(p => p.ObjectId == objectId) as LayoutDocument;

            if (control == null)
            {
                control = Scope.Resolve<ILayoutDocument>(
                    new PositionalParameter(0, objectId)) as LayoutDocument;
            }

            control.ParentObjectId = parentObjectId;

            ParseElementBody(context, control, formControl);
            ParseElementDimensions(control, formControl);
            ParseElementFont(context, control, formControl);
            ParseSymbolList(context, control, formControl, true);
            ParseSymbol(context, control, formControl, false);

            return control;
        }
        catch (Exception ex)
        {
            _logger.Warn(ex,
                $"FAILED on document element '{objectId.ToStringWithoutBraces()}'");

            throw;
        }
    }

    /// <summary>
    /// Sends a legacy control to the parser for its type and returns the parsed element, or null
    /// when the type has no case. Types without a case, such as OrgLookupList and
    /// OrgBinaryLookupList, only log a warning; the caller skips them.
    /// </summary>
    public async Task<LayoutElement> ParseFormControl(
        Guid parentObjectId, FormControl formControl, DesignDataContext context)
    {
        LayoutElement element = null;

        OrgDataControlTypesEnum type = formControl.Type;

        switch (type)
        {
            case OrgDataControlTypesEnum.OrgDataControlTypesEnumForm:
                element = ParseDocument(parentObjectId, formControl, context);
                break;

            case OrgDataControlTypesEnum.OrgDataControlTypesEnumOrgLabel:
            case OrgDataControlTypesEnum.OrgDataControlTypesEnumOrgThinLabel:
                element = ParseLabel(parentObjectId, formControl, context);
                break;

            case OrgDataControlTypesEnum.OrgDataControlTypesEnumOrgCheckbox:
                element = ParseCheckbox(parentObjectId, formControl, context);
                break;

            case OrgDataControlTypesEnum.OrgDataControlTypesEnumOrgTextbox:
            case OrgDataControlTypesEnum.OrgDataControlTypesEnumOrgMemo:
            case OrgDataControlTypesEnum.OrgDataControlTypesEnumOrgPopupEdit:
            case OrgDataControlTypesEnum.OrgDataControlTypesEnumOrgRichTextbox:
                // ParseTextbox returns null instead of throwing when it fails. That null is passed
                // on here, so the textbox is silently left out after its warning.
                element = ParseTextbox(parentObjectId, formControl, context);
                break;

            case OrgDataControlTypesEnum.OrgDataControlTypesEnumOrgCommandButton:
                element = ParseActionButton(parentObjectId, formControl, context);
                break;

            case OrgDataControlTypesEnum.OrgDataControlTypesEnumOrgBorder:
                element = ParseBorder(parentObjectId, formControl, context);
                break;

            case OrgDataControlTypesEnum.OrgDataControlTypesEnumOrgCombobox:
            case OrgDataControlTypesEnum.OrgDataControlTypesEnumOrgListBox:
                element = ParseLookupList(parentObjectId, formControl, context);
                break;

            case OrgDataControlTypesEnum.OrgDataControlTypesEnumOrgTabstrip:
                element = await ParseTabStrip(parentObjectId, formControl, context);

                // ParseTabStrip swallows its own errors and returns null. This check turns that
                // null into an exception, so a broken tab strip stops the export instead of
                // vanishing.
                if (element is not ITabControl)
                {
                    throw new NullReferenceException(
                        "FAILED creating a TabControl element");
                }

                break;

            case OrgDataControlTypesEnum.OrgDataControlTypesEnumOrgDatePicker:
            case OrgDataControlTypesEnum.OrgDataControlTypesEnumOrgTimePicker:
            case OrgDataControlTypesEnum.OrgDataControlTypesEnumOrgDateTimePicker:
                element = ParseDateTimeControl(parentObjectId, formControl, context);
                break;

            case OrgDataControlTypesEnum.OrgDataControlTypesEnumOrgActiveXCtrl:
                element = ParseActiveXElement(parentObjectId, formControl, context);
                break;

            case OrgDataControlTypesEnum.OrgDataControlTypesEnumOrgOptions:
                element = ParseOptionsSelector(parentObjectId, formControl, context);
                break;

            default:
                Guid objectId = new Guid(formControl._Oid.OidBytes());
                _logger.Warn($"FormControl '{objectId.ToStringWithoutBraces()}' " +
                    $"[{formControl.Name};{formControl.Type}] not processed!");
                return null;
        }

        return element;
    }

    /// <summary>
    /// Parses plain and thin labels. The legacy text becomes StaticText, and the image list may set
    /// the stretch mode.
    /// </summary>
    public LayoutElement ParseLabel(
        Guid parentObjectId, FormControl formControl,
        DesignDataContext context)
    {
        Guid objectId = new Guid(formControl._Oid.OidBytes());

        try
        {
            var control =
                context.Elements
                    .FirstOrDefault(p => p.ObjectId == objectId) as LayoutLabel;

            if (control == null)
            {
                control = Scope.Resolve<ILayoutLabel>(
                    new PositionalParameter(0, objectId)) as LayoutLabel;
            }

            control.ParentObjectId = parentObjectId;

            ParseElementBody(context, control, formControl);
            ParseElementDimensions(control, formControl);
            ParseElementFont(context, control, formControl);
            ParseSymbolList(context, control, formControl, true);

            control.DecimalDigits = formControl.DecimalDigits();
            control.Is3D = !formControl.Flat;
            control.StaticText = formControl.Text;
            control.UseShortcutKey = formControl.Shortcut;

            return control;
        }
        catch (Exception ex)
        {
            _logger.Warn(ex,
                $"FAILED on label element '{objectId.ToStringWithoutBraces()}'");

            throw;
        }
    }

    /// <summary>
    /// Maps a legacy list column onto a LayoutColumn under the frame. Unlike the form controls, its
    /// id comes from the ObjectId extension and not from the Oid bytes. The lookup uses
    /// context.Columns without a type cast. Failures are logged as errors and rethrown.
    /// </summary>
    private LayoutColumn ParseListColumn(
        Guid frameObjectId, ListColumn listColumn, DesignDataContext context)
    {
        Guid objectId = listColumn.ObjectId();

        try
        {
            var column = context.Columns
                .FirstOrDefault(p => p.ObjectId == objectId);

            if (column == null)
            {
                column = Scope.Resolve<ILayoutColumn>(
                        new PositionalParameter(0, objectId)) as LayoutColumn;
            }

            column.FrameObjectId = frameObjectId;
            column.DecimalDigits = listColumn.Decimals;
            column.Expression = listColumn.ParserExpression();
            column.StaticTitle = listColumn.StaticTitle;
            column.HeaderExpression = listColumn.TitleExpression();
            column.HorizontalAlignment = AlignmentConverter.ToHorizontalAlignment(listColumn.Align);
            column.Name = listColumn.Name;
            column.UseStandardFont = listColumn.DefaultFont;
            column.Width = listColumn.Width;

            // When the legacy column has no field, a reused column keeps its previous
            // FieldObjectId.
            if (listColumn.Field != null)
            {
                column.FieldObjectId = listColumn.Field.ObjectId();
            }

            return column;
        }
        catch (Exception ex)
        {
            _logger.Error(ex,
                $"FAILED on ListColumn '{objectId}'");
            throw;
        }
    }

    /// <summary>
    /// Parses combo boxes and list boxes. ParseElementBody skips their Expression, so only
    /// FieldObjectId binds them. The image list never sets a stretch mode for them.
    /// </summary>
    private LayoutElement ParseLookupList(
        Guid parentObjectId, FormControl formControl, DesignDataContext context)
    {
        Guid objectId = new Guid(formControl._Oid.OidBytes());

        try
        {
            var control = context.Elements.FirstOrDefault(p => p.ObjectId == objectId) as LookupList;

            if (control == null)
            {
                control = Scope.Resolve<ILookupList>(
                    new PositionalParameter(0, objectId)) as LookupList;
            }

            control.ParentObjectId = parentObjectId;

            ParseElementBody(context, control, formControl);
            ParseElementDimensions(control, formControl);
            ParseElementFont(context, control, formControl);
            ParseSymbolList(context, control, formControl, false);

            control.FieldObjectId = formControl.FieldObjectId();

            return control;
        }
        catch (Exception ex)
        {
            _logger.Warn(ex,
                $"FAILED on lookup list element '{objectId.ToStringWithoutBraces()}'");
            throw;
        }
    }

    /// <summary>
    /// Applies the parts shared by every control: name, position from ItemIndex, expressions,
    /// alignment, properties and translations. Alignment is derived from the single legacy Align
    /// value for both axes.
    /// </summary>
    private void ParseElementBody(
        DesignDataContext context, LayoutElement element, FormControl formControl)
    {
        element.Name = formControl.Name;
        element.Position = formControl.ItemIndex;

        if ( /* 11 (OrgCombobox) || 12 (OrgListbox) || 19 (OrgLookupList) || 13 (OrgBinaryLookupList) */
            (formControl.Type == OrgDataControlTypesEnum.OrgDataControlTypesEnumOrgCombobox) ||
            (formControl.Type == OrgDataControlTypesEnum.OrgDataControlTypesEnumOrgListBox) ||
            (formControl.Type == OrgDataControlTypesEnum.OrgDataControlTypesEnumOrgLookupList) ||
            (formControl.Type == OrgDataControlTypesEnum.OrgDataControlTypesEnumOrgBinaryLookupList))
        {
            /* DATA BINDING ON VALUE ONLY! */
        }
        else
        {
            element.Expression = formControl.ParserExpression();
        }

        // ActiveX controls get neither a tooltip nor a view-state expression. On a reused element
        // these keep whatever values they had.
        if (formControl.Type != OrgDataControlTypesEnum.OrgDataControlTypesEnumOrgActiveXCtrl)
        {
            element.TooltipExpression = formControl.TooltipExpression();
        }

        /* Alignment */
        element.HorizontalAlignment = AlignmentConverter.ToHorizontalAlignment(formControl.Align);
        element.VerticalAlignment = AlignmentConverter.ToVerticalAlignment(formControl.Align);

        if (formControl.Type != OrgDataControlTypesEnum.OrgDataControlTypesEnumOrgActiveXCtrl)
        {
            element.ViewStateExpression = formControl.ViewStateExpression();
        }

        ParseProperties(element, formControl.Properties);
        // This must stay after the expression assignments, because ParseTranslations reads
        // Expression and TooltipExpression.
        ParseTranslations(context, element);
    }

    /// <summary>
    /// Copies the legacy position and size one to one, with no unit conversion.
    /// </summary>
    private static void ParseElementDimensions(
        ILayoutElement element, FormControl formControl)
    {
        element.Height = formControl.Height;
        element.Width = formControl.Width;
        element.Left = formControl.Left;
        element.Top = formControl.Top;
    }

    /// <summary>
    /// Sets the font expression and the standard-font flag for every control. A control-level font
    /// is then linked by name: an unnamed font gets a name built from "Font." and the element's id.
    /// An existing LayoutFont with that name is reused without writing anything. Otherwise
    /// ParseFont stores the font and its id is assigned.
    /// </summary>
    private void ParseElementFont(
        DesignDataContext context, ILayoutElement element, FormControl formControl)
    {
        /* Font expression */
        element.FontParserExpression = formControl.FontParserExpression();

        /* UseStandardFont */
        element.UseStandardFont = formControl.DefaultFont;

        /*
         * If we have a control-level font declaration,
         * we use an existing LayoutFont of that name
         * or generate a new one.
         */
        if (formControl.Font == null) return;

        string fontName = formControl.Font.Name;

        if (string.IsNullOrEmpty(fontName))
        {
            fontName = $"Font.{element.ObjectId.ToStringWithoutBraces()}";
        }

        if (!string.IsNullOrEmpty(fontName))
        {
            LayoutFont layoutFont = context.Fonts.FirstOrDefault(
                p => p.Name == fontName);

            if (layoutFont != null)
            {
                /*
                 * We have a font with this name.
                 * Use the existing font.
                 */
                ((LayoutElement)element).FontObjectId = layoutFont.ObjectId;

                return;
            }
        }

        // ParseFont is waited on synchronously. ParseFont searches for an existing font by the
        // legacy font's own name and uses the generated name only when that name is empty.
        Task<Guid> task = ParseFont(context, fontName, formControl.Font, false, true);
        ((LayoutElement)element).FontObjectId = task.Result;
    }

    /// <summary>
    /// Creates or updates a LayoutFont from a legacy font and stores it through the
    /// [org].[spInsertLayoutFont] procedure. The color is written as eight upper-case hex digits;
    /// for an integer 255 that is 000000FF. Errors from the procedure are logged and swallowed, and
    /// the ObjectId is returned whether or not the insert succeeded.
    /// </summary>
    public async Task<Guid> ParseFont(
       DesignDataContext context, string name, Font font,
        bool standardFont = false, bool isAttachedFont = false)
    {
        LayoutFont fontDescriptor =
            context.Fonts.FirstOrDefault(
                   p => p.Name == font.Name)
            ?? (LayoutFont)Scope.Resolve<ILayoutFont>();

        fontDescriptor.Name = font.Name;

        // The caller's name is used only when the legacy font has none, for example the generated
        // "Font." name.
        if (string.IsNullOrEmpty(fontDescriptor.Name)) fontDescriptor.Name = name;

        fontDescriptor.Color = font.Color.ToString("X8");
        fontDescriptor.FontFamily = font.FaceName;
        fontDescriptor.FontSize = font.Size;
        fontDescriptor.IsBold = font.Bold;
        fontDescriptor.IsItalic = font.Italic;
        fontDescriptor.IsUnderline = font.Underline;
        fontDescriptor.IsAttachedFont = isAttachedFont;
        fontDescriptor.IsStandardFont = standardFont;

        bool mustClose = false;

        try
        {
            DbCommand command = context.Database.Connection.CreateCommand();
            command.CommandText = "[org].[spInsertLayoutFont]";
            command.CommandType = CommandType.StoredProcedure;
            command.Parameters.AddRange(
                new[]
                {
                    new SqlParameter("@currentUser", context.CurrentUser.ObjectId),
                    new SqlParameter("@objectId", fontDescriptor.ObjectId),
                    new SqlParameter("@name", fontDescriptor.Name),
                    new SqlParameter("@fontFamily", fontDescriptor.FontFamily),
                    new SqlParameter("@fontSize", fontDescriptor.FontSize),
                    new SqlParameter("@color", fontDescriptor.Color),
                    new SqlParameter("@colorValue", fontDescriptor.ColorValue),
                    new SqlParameter("@isBold", fontDescriptor.IsBold),
                    new SqlParameter("@isItalic", fontDescriptor.IsItalic),
                    new SqlParameter("@isUnderline", fontDescriptor.IsUnderline),
                    new SqlParameter("@isAttachedFont", fontDescriptor.IsAttachedFont),
                    new SqlParameter("@isStandardFont", fontDescriptor.IsStandardFont),
                });

            if (context.Database.Connection.State != ConnectionState.Open)
            {
                mustClose = true;
                await context.Database.Connection.OpenAsync();
            }

            await command.ExecuteNonQueryAsync();
        }
        catch (Exception ex)
        {
            _logger.Error(ex);
        }
        finally
        {
            if (mustClose) context.Database.Connection.Close();
        }

        return fontDescriptor.ObjectId;
    }

    /// <summary>
    /// Parses an option group. It binds to its field, carries the legacy string length and shortcut
    /// flag, and its image list never sets a stretch mode.
    /// </summary>
    private LayoutElement ParseOptionsSelector(
        Guid parentObjectId, FormControl formControl, DesignDataContext context)
    {
        Guid objectId = new Guid(formControl._Oid.OidBytes());

        try
        {
            var control = context.Elements
                .FirstOrDefault(p => p.ObjectId == objectId) as OptionsSelector;

            if (control == null)
            {
                control = Scope.Resolve<IOptionsSelector>(
                    new PositionalParameter(0, objectId)) as OptionsSelector;
            }

            control.ParentObjectId = parentObjectId;

            ParseElementBody(context, control, formControl);
            ParseElementDimensions(control, formControl);
            ParseElementFont(context, control, formControl);
            ParseSymbolList(context, control, formControl, false);

            control.FieldObjectId = formControl.FieldObjectId();
            control.StringLength = formControl.StringLength;
            control.UseShortcutKey = formControl.Shortcut;

            return control;
        }
        catch (Exception ex)
        {
            _logger.Warn(ex,
                $"FAILED on OptionsSelector element '{objectId.ToStringWithoutBraces()}'");
            throw;
        }
    }

    /// <summary>
    /// Turns a control's single icon into a new Symbol saved through the context. The legacy object
    /// writes the icon to a bitmap file, which is then read back into memory. The image is named
    /// after the control, or after its Oid-derived id when the control has no name. Any failure is
    /// swallowed, so a control whose icon cannot be saved or read keeps its current symbol.
    /// </summary>
    private void ParseSymbol(
        DesignDataContext context, ILayoutElement element,
        FormControl formControl, bool canHaveStretchOption)
    {
        if (!formControl.HasIcon) return;

        try
        {
            string tempFile =
                "C:\\Temp\\ImageLists\\" +
                formControl.Name + "-Icon.bmp";

            /* Icon to disk */
            formControl.SaveIcon(tempFile);

            OrgImage orgImage = new OrgImage();
            byte[] bitmapData = null;

            using (var strm = new FileStream(
                tempFile, FileMode.Open, FileAccess.Read, FileShare.Read))
            {
                // A length above int.MaxValue could not fit into one byte array or into the int
                // count given to Read.
                if (strm.Length > 0x7fffffff)
                {
                    throw new NotSupportedException(
                        $"Images larger than {2047} MBytes are not supported");
                }

                bitmapData = new byte[strm.Length];
                strm.Read(bitmapData, 0, (int)strm.Length);
            }

            orgImage.Extension = "bmp";
            orgImage.ImageData = bitmapData;
            orgImage.ImageType = ImageType.BitMap;

            /* Name */
            orgImage.Name = formControl.Name;

            if (string.IsNullOrEmpty(orgImage.Name))
            {
                Guid buttonObjectId = new Guid(formControl._Oid.OidBytes());
                orgImage.Name = buttonObjectId.ToStringWithoutBraces();
            }

            var symbol = new Symbol
            {
                Image = orgImage,
                Name = orgImage.Name
            };

            symbol.Save(context);

            element.Symbol = symbol;

            // The stretch mode is written only for element kinds that allow it. Others keep their
            // current mode.
            if (canHaveStretchOption)
            {
                element.SymbolStretchMode =
                    StretchModeConverter.ToStretchMode(formControl.StretchMode);
            }
        }
        catch
        {
            /* NOTE: May just be missing. */
        }
    }

    /// <summary>
    /// Links an element to an existing SymbolGroup with the same name as the legacy image list. No
    /// group is ever created here: a missing group only logs a warning, and any exception is
    /// swallowed.
    /// </summary>
    private void ParseSymbolList(
        DesignDataContext context, ILayoutElement element,
        FormControl formControl, bool canHaveStretchOption)
    {
        try
        {
            if (formControl.ImageList != null)
            {
                var symbolGroup =
                    context.Set<SymbolGroup>()
                        .FirstOrDefault(p => p.Name == formControl.ImageList.Name);

                if (symbolGroup == null)
                {
                    _logger.Warn(
                        $"Symbol Group with name '{formControl.ImageList.Name}' not found");
                }
                else
                {
                    element.SymbolGroup = symbolGroup;

                    if (canHaveStretchOption)
                    {
                        element.SymbolStretchMode =
                            StretchModeConverter.ToStretchMode(formControl.StretchMode);
                    }
                }
            }
        }
        catch
        {
            /* NOTE: May just be missing. */
        }
    }

    /// <summary>
    /// Parses one sub-form into a tab item and its child controls, reusing a stored tab item by id.
    /// Each child is parsed with the tab item as its parent. A stored child with the same id is
    /// removed before the new one is added, so reruns do not duplicate children. Only non-null
    /// children advance the progress.
    /// </summary>
    public async Task<ILayoutElement> ParseTabItem(
        Guid parentObjectId, SubForm subForm, DesignDataContext context)
    {
        Guid objectId = new Guid(subForm._Oid.OidBytes());
        string caption = subForm.Name;
        int total = subForm.FormControls.Count;
        int count = 0;

        OnSubProgressControl(
            ProgressControlAction.Start, 
            string.Format(
                Resources.Properties.Resources.Header_SubFormControls1, caption), total);

        try
        {
            LayoutTabItem control =
                context.Elements.FirstOrDefault(
                    p => p.ObjectId == objectId)
                        as LayoutTabItem;

            if (control == null)
            {
                control = Scope.Resolve<ITabItem>(
                    new PositionalParameter(0, objectId)) as LayoutTabItem;
            }

            control.ParentObjectId = parentObjectId;

            control.Name = caption;

            /* Title (stripped) */
            if (!string.IsNullOrEmpty(subForm.Title))
            {
                // Removes every character that is not a word character, dot, at sign or hyphen.
                // For example, "Main Data (1)" becomes "MainData1".
                control.Title = new Regex("[^\\w\\.@-]").Replace(
                    subForm.Title, "");
            }

            foreach (FormControl formControl in subForm.FormControls.Cast<FormControl>())
            {
                LayoutElement control2 =
                    await ParseFormControl(
                        control.ObjectId, formControl, context);

                if (control2 != null)
                {
                    ILayoutElement element = control.Children.FirstOrDefault(p => p.ObjectId == control2.ObjectId);

                    if (element != null)
                    {
                        control.Remove(element);
                    }

                    control.Add(control2);

                    OnNotifySubProgress(++count, total);
                }
            }

            return control;
        }
        catch (Exception ex)
        {
            // The warning is logged and the exception rethrown. ParseTabStrip catches it and
            // returns null.
            _logger.Warn(ex,
                $"FAILED on tab item element '{objectId.ToStringWithoutBraces()}'");

            throw;
        }
    }

    /// <summary>
    /// Parses a tab strip and its tab items, reusing a stored control by id and refreshing it
    /// first. Each tab item is added at its sub-form position only if the control does not already
    /// contain it. Any exception is logged and the method returns null, which ParseFormControl
    /// turns into an error.
    /// </summary>
    public async Task<LayoutElement> ParseTabStrip(
        Guid parentObjectId, FormControl formControl, DesignDataContext context)
    {
        Guid objectId = new Guid(formControl._Oid.OidBytes());

        try
        {
            var control =
                context.Elements
                    .FirstOrDefault(p => p.ObjectId == objectId) as LayoutTabControl;

            if (control != null)
            {
                control.Refresh(true);
            }
            else
            {
                control = Scope.Resolve<ITabControl>(
                    new PositionalParameter(0, objectId)) as LayoutTabControl;
            }

            control.ParentObjectId = parentObjectId;

            ParseElementBody(context, control, formControl);
            ParseElementDimensions(control, formControl);
            ParseElementFont(context, control, formControl);
            ParseSymbolList(context, control, formControl, false);

            int count = 0;

            foreach (SubForm subForm in formControl.SubForms.Cast<SubForm>())
            {
                /* Tab-Item */

                _logger.Debug($"Parsing sub-control '{subForm.Title}'");

                // A tab item that is not an ITabItem becomes null here and aborts the tab strip.
                ITabItem ksTab = await ParseTabItem(control.ObjectId, subForm, context) as ITabItem;

                if (ksTab == null)
                {
                    throw new NullReferenceException(
                        "FAILED creating a TabItem element");
                }

                if (!control.Contains(ksTab))
                {
                    control.Add(ksTab, count);
                }

                count++;
            }

            OnSubProgressControl(
                ProgressControlAction.Start, Resources.Properties.Resources.Header_FormControls);

            return control;
        }
        catch (Exception ex)
        {
            _logger.Warn(ex,
                $"FAILED on tab strip element '{objectId.ToStringWithoutBraces()}'");
        }

        return null;
    }

    /// <summary>
    /// Parses text boxes, memos, popup editors and rich text boxes into one Textbox type.
    /// IsMultiLine is true only for memos and IsPopup only for popup editors. Popup editors skip
    /// Is3D, so a reused popup keeps its stored value. Exceptions are logged and swallowed, and the
    /// method then returns null.
    /// </summary>
    public LayoutElement ParseTextbox(
        Guid parentObjectId, FormControl formControl, DesignDataContext context)
    {
        Guid objectId = new Guid(formControl._Oid.OidBytes());
        OrgDataControlTypesEnum type = formControl.Type;

        try
        {
            var control = context.Elements.FirstOrDefault(p => p.ObjectId == objectId)
                as Textbox;

            if (control == null)
            {
                control = Scope.Resolve<IInputField>(
                    new PositionalParameter(0, objectId)) as Textbox;
            }

            control.ParentObjectId = parentObjectId;

            ParseElementBody(context, control, formControl);
            ParseElementDimensions(control, formControl);
            ParseElementFont(context, control, formControl);

            control.DecimalDigits = formControl.DecimalDigits();
            control.FieldObjectId = formControl.FieldObjectId();
            control.IsMultiLine = formControl.Type ==
                OrgDataControlTypesEnum.OrgDataControlTypesEnumOrgMemo;
            control.IsPopup = formControl.Type ==
                               OrgDataControlTypesEnum.OrgDataControlTypesEnumOrgPopupEdit;
            if (formControl.Type != OrgDataControlTypesEnum.OrgDataControlTypesEnumOrgPopupEdit)
            {
                control.Is3D = !formControl.Flat;
            }

            return control;
        }
        catch (Exception ex)
        {
            _logger.Warn(ex,
                $"FAILED on text box element ({type}) " +
                $"'{objectId.ToStringWithoutBraces()}'");
        }

        return null;
    }
}
