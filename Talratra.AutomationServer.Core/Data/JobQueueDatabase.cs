/*
 * Keeps the job queue in memory as a DataSet of three tables, Jobs, Schedules and PropertyValues.
 * The Schedules and PropertyValues rows point to a job through their JobId column. A generic Table
 * base adds the named columns and makes each DataTable build rows of its own typed row class, so
 * NewRow yields JobsRow, SchedulesRow or PropertyValuesRow and the casts in the New…Row methods
 * hold. The row properties read and write cells by column name, and the two named relations let a
 * job row fetch its child rows.
 */
using System;
using System.Data;
using System.Linq;

namespace Talratra.AutomationServer.Core.Data
{
    /// <summary>
    /// Typed DataSet of the job queue file: Jobs, with their Schedules and PropertyValues tied by
    /// Jobs.Id. Started, Finished and Execution read as null when the row has no value.
    /// </summary>
    public class JobQueueDatabase : DataSet
    {
        /// <summary>
        /// The three tables are built by these initializers before the constructor body runs, so
        /// they already exist when it adds them to Tables.
        /// </summary>
        public JobsDataTable Jobs { get; } = new JobsDataTable();
        public SchedulesDataTable Schedules { get; } = new SchedulesDataTable();
        public PropertyValuesDataTable PropertyValues { get; } = new PropertyValuesDataTable();

        public JobQueueDatabase()
        {
            DataSetName = "JobQueueDatabase";
            // All three tables must belong to this DataSet before Relations.Add can link their
            // columns, so the tables are added first.
            Tables.Add(Jobs);
            Tables.Add(Schedules);
            Tables.Add(PropertyValues);
            // By default Relations.Add also creates constraints. A schedule or property row whose
            // JobId matches no job is rejected while constraints are enforced, and deleting a job
            // cascades to its child rows.
            Relations.Add("Jobs_Schedules", Jobs.Columns["Id"], Schedules.Columns["JobId"]);
            Relations.Add("Jobs_PropertyValues", Jobs.Columns["Id"], PropertyValues.Columns["JobId"]);
        }

        /// <summary>
        /// TypedTableBase makes each table enumerable as its own row type, for example foreach over
        /// Jobs yields JobsRow.
        /// </summary>
        public abstract class Table<TRow> : TypedTableBase<TRow> where TRow : DataRow
        {
            /// <summary>
            /// The factory is needed because each row class has only an internal constructor that
            /// takes the DataTable's DataRowBuilder.
            /// </summary>
            private readonly Func<DataRowBuilder, TRow> _newRow;

            /// <summary>
            /// Columns are added in the given order and keep AllowDBNull true, so any cell may hold
            /// DBNull until a key says otherwise.
            /// </summary>
            protected Table(string name, Func<DataRowBuilder, TRow> newRow, params (string Name, Type Type)[] columns)
            {
                TableName = name;
                _newRow = newRow;
                foreach (var column in columns)
                {
                    Columns.Add(column.Name, column.Type);
                }
            }

            protected override Type GetRowType() => typeof(TRow);

            /// <summary>
            /// DataTable calls this for every NewRow, which is why NewJobsRow and the other New…Row
            /// methods can cast the result.
            /// </summary>
            protected override DataRow NewRowFromBuilder(DataRowBuilder builder) => _newRow(builder);
        }

        public class JobsDataTable : Table<JobsRow>
        {
            public JobsDataTable() : base("Jobs", b => new JobsRow(b), ("Id", typeof(Guid)), ("Type", typeof(string)),
                ("State", typeof(int)), ("ScheduleType", typeof(int)), ("Created", typeof(DateTime)), ("Execution", typeof(DateTime)),
                ("Started", typeof(DateTime)), ("Finished", typeof(DateTime)), ("Result", typeof(string)))
            {
                // The primary key makes Id non-null and unique, so adding a second row with the
                // same Id throws a ConstraintException.
                PrimaryKey = new[] { Columns["Id"] };
            }

            /// <summary>
            /// The new row is detached; it only joins the table when passed to AddJobsRow.
            /// </summary>
            public JobsRow NewJobsRow() => (JobsRow)NewRow();

            public void AddJobsRow(JobsRow row) => Rows.Add(row);
        }

        public class SchedulesDataTable : Table<SchedulesRow>
        {
            public SchedulesDataTable() : base("Schedules", b => new SchedulesRow(b), ("JobId", typeof(Guid)), ("StartTime", typeof(DateTime)),
                ("Repeat", typeof(int)), ("Weekdays", typeof(string)), ("Months", typeof(string)), ("UseDays", typeof(bool)),
                ("Days", typeof(string)), ("UseWeekdays", typeof(bool)), ("WeekNumbers", typeof(string)))
            {
            }

            public SchedulesRow NewSchedulesRow() => (SchedulesRow)NewRow();

            public void AddSchedulesRow(SchedulesRow row) => Rows.Add(row);
        }

        public class PropertyValuesDataTable : Table<PropertyValuesRow>
        {
            public PropertyValuesDataTable() : base("PropertyValues", b => new PropertyValuesRow(b), ("JobId", typeof(Guid)),
                ("InternalName", typeof(string)), ("Value", typeof(string)))
            {
            }

            public PropertyValuesRow NewPropertyValuesRow() => (PropertyValuesRow)NewRow();

            public void AddPropertyValuesRow(PropertyValuesRow row) => Rows.Add(row);
        }

        public class JobsRow : DataRow
        {
            internal JobsRow(DataRowBuilder builder) : base(builder) { }

            /// <summary>
            /// Field&lt;T&gt; for a non-nullable type such as Guid or int throws on DBNull, so
            /// callers check IsIdNull or IsStateNull first. Field&lt;string&gt; simply returns
            /// null.
            /// </summary>
            public Guid Id { get => this.Field<Guid>("Id"); set => this.SetField("Id", value); }
            public string Type { get => this.Field<string>("Type"); set => this.SetField("Type", value); }
            public int State { get => this.Field<int>("State"); set => this.SetField("State", value); }
            public int ScheduleType { get => this.Field<int>("ScheduleType"); set => this.SetField("ScheduleType", value); }
            public DateTime Created { get => this.Field<DateTime>("Created"); set => this.SetField("Created", value); }
            /// <summary>
            /// The nullable type turns DBNull into null on read. Setting null writes DBNull back,
            /// because SetField stores DBNull for a null value.
            /// </summary>
            public DateTime? Execution { get => this.Field<DateTime?>("Execution"); set => this.SetField("Execution", value); }
            public DateTime? Started { get => this.Field<DateTime?>("Started"); set => this.SetField("Started", value); }
            public DateTime? Finished { get => this.Field<DateTime?>("Finished"); set => this.SetField("Finished", value); }
            public string Result { get => this.Field<string>("Result"); set => this.SetField("Result", value); }

            public bool IsIdNull() => IsNull("Id");
            public bool IsTypeNull() => IsNull("Type");
            public bool IsStateNull() => IsNull("State");
            public bool IsScheduleTypeNull() => IsNull("ScheduleType");
            public bool IsCreatedNull() => IsNull("Created");
            public bool IsExecutionNull() => IsNull("Execution");
            public bool IsStartedNull() => IsNull("Started");
            public bool IsFinishedNull() => IsNull("Finished");
            public bool IsResultNull() => IsNull("Result");

            /// <summary>
            /// GetChildRows follows the named relation to every Schedules row whose JobId equals
            /// this row's Id. Cast succeeds because SchedulesDataTable only builds SchedulesRow
            /// objects.
            /// </summary>
            public SchedulesRow[] GetSchedulesRows() => GetChildRows("Jobs_Schedules").Cast<SchedulesRow>().ToArray();

            public PropertyValuesRow[] GetPropertyValuesRows() => GetChildRows("Jobs_PropertyValues").Cast<PropertyValuesRow>().ToArray();
        }

        public class SchedulesRow : DataRow
        {
            internal SchedulesRow(DataRowBuilder builder) : base(builder) { }

            /// <summary>
            /// Schedules has no primary key, so one job may own any number of schedule rows, and
            /// there is no IsJobIdNull check here.
            /// </summary>
            public Guid JobId { get => this.Field<Guid>("JobId"); set => this.SetField("JobId", value); }
            public DateTime StartTime { get => this.Field<DateTime>("StartTime"); set => this.SetField("StartTime", value); }
            public int Repeat { get => this.Field<int>("Repeat"); set => this.SetField("Repeat", value); }
            public string Weekdays { get => this.Field<string>("Weekdays"); set => this.SetField("Weekdays", value); }
            public string Months { get => this.Field<string>("Months"); set => this.SetField("Months", value); }
            public bool UseDays { get => this.Field<bool>("UseDays"); set => this.SetField("UseDays", value); }
            public string Days { get => this.Field<string>("Days"); set => this.SetField("Days", value); }
            public bool UseWeekdays { get => this.Field<bool>("UseWeekdays"); set => this.SetField("UseWeekdays", value); }
            public string WeekNumbers { get => this.Field<string>("WeekNumbers"); set => this.SetField("WeekNumbers", value); }

            public bool IsStartTimeNull() => IsNull("StartTime");
            public bool IsRepeatNull() => IsNull("Repeat");
            public bool IsWeekdaysNull() => IsNull("Weekdays");
            public bool IsMonthsNull() => IsNull("Months");
            public bool IsUseDaysNull() => IsNull("UseDays");
            public bool IsDaysNull() => IsNull("Days");
            public bool IsUseWeekdaysNull() => IsNull("UseWeekdays");
            public bool IsWeekNumbersNull() => IsNull("WeekNumbers");

            /// <summary>
            /// These three methods write DBNull directly. Assigning null to the matching string
            /// property has the same effect.
            /// </summary>
            public void SetWeekdaysNull() => this["Weekdays"] = DBNull.Value;
            public void SetDaysNull() => this["Days"] = DBNull.Value;
            public void SetWeekNumbersNull() => this["WeekNumbers"] = DBNull.Value;
        }

        public class PropertyValuesRow : DataRow
        {
            internal PropertyValuesRow(DataRowBuilder builder) : base(builder) { }

            /// <summary>
            /// Like Schedules, PropertyValues has no key, so the same InternalName may appear more
            /// than once for a job.
            /// </summary>
            public Guid JobId { get => this.Field<Guid>("JobId"); set => this.SetField("JobId", value); }
            public string InternalName { get => this.Field<string>("InternalName"); set => this.SetField("InternalName", value); }
            public string Value { get => this.Field<string>("Value"); set => this.SetField("Value", value); }

            public bool IsInternalNameNull() => IsNull("InternalName");
            public bool IsValueNull() => IsNull("Value");
        }
    }
}
