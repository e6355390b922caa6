using System;
using System.ComponentModel.DataAnnotations.Schema;
using System.Data;
using System.Data.Entity;
using System.Data.SqlClient;
using System.Threading.Tasks;
using Autofac;
using log4net;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Messages;
using braraVio.Data.Shared;
using braraVio.Metadata.Contracts;
using TB.ComponentModel;

namespace braraVio.Metadata.Entity
{
    /// <summary>
    ///     Diese Klasse stellt einen Datenbank-Index dar.
    /// </summary>
    [Table("IndexDescriptors")]
    public sealed class IndexDescriptor : TitledEntity, IIndexDescriptor
    {
        private bool _isAutoCount;
        private bool _isUnique;
        private string _parserExpression;
        private int _position;
        private int? _stringLength;

        /// <summary>
        ///     Initialisiert eine neue Instanz der <see cref="IndexDescriptor" />-Klasse.
        /// </summary>
        public IndexDescriptor()
        {
            // Every new instance gets its own ObjectId, so a descriptor is identifiable before it
            // is saved; the three-argument constructor overwrites it with the given ID afterwards.
            ObjectId = Guid.NewGuid();
        }

        /// <summary>
        ///     Initialisiert eine neue Instanz der <see cref="IndexDescriptor" />-Klasse.
        /// </summary>
        /// <param name="name">Der Name des Indexes.</param>
        public IndexDescriptor(string name)
            : this()
        {
            Name = name;
        }

        /// <summary>
        ///     Initialisiert eine neue Instanz der <see cref="IndexDescriptor" />-Klasse.
        /// </summary>
        /// <param name="indexObjectId">Die ID des Indexes.</param>
        /// <param name="tableObjectId">Die ID der zugehörigen Tabelle.</param>
        /// <param name="name">Der Name des Indexes.</param>
        public IndexDescriptor(Guid indexObjectId, Guid tableObjectId, string name)
            : this()
        {
            // Set only the foreign key, not TableEntry, so this descriptor can refer to a table
            // without loading that table.
            ObjectId = indexObjectId;
            Name = name;
            TableObjectId = tableObjectId;
        }

        /// <summary>
        ///     Gibt an, ob der Wert per Funktion automatisch hochgezählt wird.
        /// </summary>
        /// <value><c>true</c>, wenn der Wert per Funktion automatisch hochgezählt wird, andernfalls <c>false</c>.</value>
        public bool IsAutoCount
        {
            get => _isAutoCount;
            set => SetPropertyValue(ref _isAutoCount, value);
        }

        /// <summary>
        ///     Gibt an, ob der Index eindeutige Werte enthalten muss.
        /// </summary>
        /// <value><c>true</c>, wenn der Index eindeutige Werte enthalten muss, andernfalls <c>false</c>.</value>
        public bool IsUnique
        {
            get => _isUnique;
            set => SetPropertyValue(ref _isUnique, value);
        }

        protected override ILog Logger => _logger;

        /// <inheritdoc />
        /// <summary>
        ///     Ruft den Formatstring ab, der beim Parsen des Indizes verwendet wird.
        /// </summary>
        /// <value>Ein Formatstring.</value>
        public string ParserExpression
        {
            get => _parserExpression;
            set => SetPropertyValue(ref _parserExpression, value);
        }

        /// <inheritdoc />
        /// <summary>
        ///     Ruft die Position des Indizes innerhalb der Feld-Liste ab oder legt diese fest.
        /// </summary>
        /// <value>Die Position des Indizes innerhalb der Feld-Liste.</value>
        public int Position
        {
            get => _position;
            set => SetPropertyValue(ref _position, value);
        }

        protected override Autofac.ILifetimeScope Scope => MetadataInstance.Scope;

        /// <summary>
        ///     Ruft die maximal zulässige Stringlänge ab, wenn es sich um einen Wert vom Typ <see cref="System.String" /> handelt.
        /// </summary>
        /// <value>Eine Zahl, die die maximal zulässige Stringlänge darstellt.</value>
        public int? StringLength
        {
            get => _stringLength;
            set => SetPropertyValue(ref _stringLength, value);
        }

        /// <summary>
        ///     Ruft den SQL-Ausdruck ab, mit dem die Funktion zum Erzeugen des Feldes generiert wird.
        /// </summary>
        /// <value>Ein <see cref="System.String" />, das den SQL-Ausdruck enthält.</value>
        public string SqlExpression { get; set; }

        /// <inheritdoc />
        /// <summary>
        ///     Ruft die Tabellenbeschreibung ab, zu der der Index gehört, oder legt diese fest.
        /// </summary>
        /// <value>Eine Tabellenbeschreibung.</value>
        public ITableDescriptor Table
        {
            get => TableEntry;
            internal set
            {
                // A null table is rejected here, so TableEntry and TableObjectId are always set
                // together through this setter.
                value = value.ArgumentNotNull(nameof(ITableDescriptor));

                // The cast assumes every ITableDescriptor passed in is a TableDescriptor; any
                // other implementation throws InvalidCastException.
                TableEntry = (TableDescriptor) value;
                TableObjectId = value.ObjectId;
            }
        }

        /// <summary>
        ///     Ruft den Fremdschlüssel des Eltern-Objektes ab.
        /// </summary>
        /// <value>Der Inhalt der ID.</value>
        [ForeignKey("TableObjectId")]
        public TableDescriptor TableEntry { get; set; }

        /// <summary>
        ///     Ruft den Wert des Elternobjektes ab.
        /// </summary>
        /// <value>Der Inhalt des Elternobjektes.</value>
        public Guid TableObjectId { get; set; }

        protected override TContext CreateDataContext<TContext>() => Scope.Resolve<TContext>(
            new TypedParameter(typeof(string), MetadataInstance.ConnectionString));

        /// <summary>
        /// Update permission is checked before anything is attached to the context, so a denied
        /// save leaves the context untouched.
        /// </summary>
        public override void Save<TContext>(TContext context)
        {
            if (!CanUpdate)
            {
                throw new UnauthorizedAccessException(Resources.Error_PermissionCantUpdate);
            }

            // Marking the parent table Unchanged stops Entity Framework from inserting or updating
            // the table along with the index when the graph is attached.
            if (TableEntry is not null)
            {
                context.Entry(TableEntry).State = EntityState.Unchanged;
            }

            base.Save(context);
        }

        /// <summary>
        /// Saving goes through a stored procedure instead of the change tracker; the context must
        /// be a DataContext or ArgumentIsOfType throws before a command is created.
        /// </summary>
        public override async Task SaveAsync<TContext>(TContext context)
        {
            var safeContext = context.ArgumentIsOfType<DataContext>();
            var command = safeContext.Database.Connection.CreateCommand();

            try
            {
                // Setup command
                command.CommandType = CommandType.StoredProcedure;
                command.CommandText = "[org].[spInsertIndexDescriptor]";
                // The parameter names must match the procedure's signature exactly; renaming one
                // here without changing the procedure breaks the call.
                command.Parameters.Add(new SqlParameter("@currentUser", CurrentUser.ObjectId));
                command.Parameters.Add(new SqlParameter("@indexObjectId", ObjectId));
                command.Parameters.Add(new SqlParameter("@tableObjectId", TableObjectId));
                command.Parameters.Add(new SqlParameter("@name", Name));
                command.Parameters.Add(new SqlParameter("@position", Position));
                command.Parameters.Add(new SqlParameter("@isAutoCount", IsAutoCount));
                command.Parameters.Add(new SqlParameter("@isUnique", IsUnique));
                // A null StringLength or expression is passed as a parameter with a null value
                // rather than DBNull.Value.
                command.Parameters.Add(new SqlParameter("@stringLength", StringLength));
                command.Parameters.Add(new SqlParameter("@sqlExpression", SqlExpression));
                command.Parameters.Add(new SqlParameter("@parserExpression", ParserExpression));
                command.Parameters.Add(new SqlParameter("@comment", Comment));
                command.Parameters.Add(new SqlParameter("@staticTitle", StaticTitle));
                command.Parameters.Add(new SqlParameter("@titleExpression", TitleExpression));
                command.Parameters.Add(new SqlParameter("@titleObjectId", TitleObjectId));

                // Special parameters
                command.Parameters.Add(new SqlParameter("@uniqueId", SqlDbType.Int) {Direction = ParameterDirection.Output});

                // The command is handed to the base save together with the callback for associated
                // data, so the output parameter is read only after that call has completed.
                await base.SaveAsync<TContext>(context, command, SaveAssociatedAsync<TContext>, false);

                // Get special parameters
                UniqueId = command.Parameters["@uniqueId"].Value.To<int>();
            }
            finally
            {
                // Disposed in finally so the command is released even when the procedure or the
                // base save throws.
                command.Dispose();
            }
        }

        /// <summary>
        ///     Gibt eine Zeichenfolge zurück, die dieses <see cref="IndexDescriptor" />-Objekt darstellt.
        /// </summary>
        /// <returns>Eine Zeichenfolge, die dieses <see cref="IndexDescriptor" />-Objekt darstellt.</returns>
        public override string ToString() => $"IndexDescriptor: {ObjectId.ToStringWithoutBraces()}|{Position}|{Name}";

        /// <summary>
        /// Static field, so every instance shares one logger.
        /// </summary>
        private static readonly ILog _logger = typeof(IndexDescriptor).Logger();
    }
}
