/*
 * Starts the WPF application. On startup it configures log4net, logs every unhandled exception and
 * logs the command-line arguments. It turns on the insight flag when an argument is "insight",
 * then builds the Autofac container that windows resolve their view models from. The container
 * hands out duplex WCF channels to the interaction service, and all of them report back to one
 * shared callback object. User settings are saved on exit.
 */
using System;
using System.ServiceModel;
using System.Windows;
using Autofac;
using Autofac.Integration.Wcf;
using braraVio.Common.Diagnostics;
using braraVio.PortalConnector.Contracts;
using log4net.Config;
using System.Linq;
using log4net;
using System.Text;
using braraVio.PortalConnector.ViewModel;
using braraVio.PortalConnector.Extensions;

namespace braraVio.PortalConnector
{
	/// <summary>
	/// Interaction logic for App.xaml
	/// </summary>
	public partial class App : Application, IPortalConnectorApp
	{
		private static readonly ILog _logger = typeof(App).Logger();

		public IContainer Container { get; private set; }
		public bool IsInsightEnabled { get; set; }

		protected override void OnStartup(StartupEventArgs args)
		{
			base.OnStartup(args);
			// Logging is configured first so that the unhandled-exception handler and the start
			// message below go to the configured appenders.
			XmlConfigurator.Configure();

			AppDomain.CurrentDomain.UnhandledException += (sender, eventArgs) => _logger.Error("FAILED with not handled exception: {0}", eventArgs.ExceptionObject);

			StringBuilder startMessageBuilder = new StringBuilder();
			// Example trace: arguments "a" and "insight" produce "Application started with 2
			// arguments [0: a|1: insight]".
			startMessageBuilder.AppendFormat("Application started with {0} arguments", args.Args.Count());
			if (args.Args.Any())
			{
				startMessageBuilder.Append(" [");

				int argumnetIndex = 0;
				foreach (string argument in args.Args)
				{
					if (argumnetIndex > 0)
					{
						startMessageBuilder.Append("|");
					}
					startMessageBuilder.AppendFormat("{0}: {1}", argumnetIndex, argument);
					++argumnetIndex;
				}

				startMessageBuilder.Append("]");
			}

			// The argument is lowercased first, so "Insight" or "INSIGHT" also enable the flag,
			// but only a whole-argument match counts.
			if (args.Args.Any(p => p.ToLowerInvariant() == "insight"))
			{
				IsInsightEnabled = true;
			}

			ILog logger = typeof(App).Logger();
			logger.Info(startMessageBuilder.ToString());

			// The container is built last, after the flag is set, and Container stays null until
			// this line has run.
			Container = ConfigureIoC();
		}

		protected override void OnExit(ExitEventArgs e)
		{
			base.OnExit(e);
		}

		private static IContainer ConfigureIoC()
		{
			_logger.Debug("Setting-up the IoC registration");
			try
			{
				ContainerBuilder builder = new ContainerBuilder();
				// A single callback instance serves the whole app, so every channel created below
				// reports to the same object.
				builder.RegisterType<InteractionServiceCallback>().As<IInteractionServiceCallback>().SingleInstance();
				builder.Register(c => new DuplexChannelFactory<IInteractionService>(typeof(InteractionServiceCallback), "InteractionService")).SingleInstance();
				// Each resolve of IInteractionService creates a new channel bound to the shared
				// callback, and UseWcfSafeRelease closes or aborts it when its lifetime scope
				// ends.
				builder.Register(c => c.Resolve<DuplexChannelFactory<IInteractionService>>().CreateChannel(new InstanceContext(c.Resolve<IInteractionServiceCallback>())))
					.As<IInteractionService>().UseWcfSafeRelease();

				builder.RegisterType<EditDialogViewModel>();
				builder.RegisterType<MainViewModel>();

				return builder.Build();
			}
			catch (Exception ex)
			{
				_logger.Error(ex, "FAILED initializing IoC!");
				// The error is rethrown so startup fails, while the finally block still logs
				// "Finished" whether or not the build succeeded.
				throw;
			}
			finally
			{
				_logger.Info("Finished initializing IoC");
			}
		}
		private void App_OnExit(object sender, ExitEventArgs e) => braraVio.PortalConnector.Properties.Settings.Default.Save();
	}

}
