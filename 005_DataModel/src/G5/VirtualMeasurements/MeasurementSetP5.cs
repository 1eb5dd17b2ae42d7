/*
 * Drives a P5 virtual injection through the injected service and keeps the base class's running
 * flag in step with the calls it makes. Start restarts an active injection by stopping it first
 * and then flagging the new start as a frequency change. Stop, UpdateFrequency and per-channel
 * waveform updates reach the service only while running; otherwise they return null or do nothing.
 */
using VelraBex.Infrastructure.Domain.VirtualInjection;
using VelraBex.Infrastructure.Services;
using System.Collections.Generic;
using System.Linq;

namespace DataModel.G5.VirtualMeasurements
{
    public class MeasurementSetP5 : MeasurementSet
    {
        private readonly IVirtualInjectionP5Service virtualInjectionP5Service;

        public MeasurementSetP5(IVirtualInjectionP5Service virtualInjectionP5Service)
            : base(0)
        {
            this.virtualInjectionP5Service = virtualInjectionP5Service;
        }

        public List<MeasurementChannel> MeasurementChannels =>
            Channels.Where(x => x.Type == Channel.ChannelType.Measurement)
                .Cast<MeasurementChannel>()
                .ToList();

        public override IInjectionMessage Start()
        {
            bool changingFrequency = false;

            // A running set is stopped before it is started again, and the restart passes
            // changingFrequency as true to the service.
            if (running)
            {
                var stopResult = Stop();
                if (!stopResult.Success)
                {
                    // If the stop fails, its result is returned unchanged, and running is already
                    // false because Stop clears the flag before it calls the service.
                    return stopResult;
                }

                changingFrequency = true;
            }

            running = true;

            return virtualInjectionP5Service.StartVirtualInjection(Channels.ToList<IChannel>(),
                Frequency, changingFrequency);
        }

        public override IInjectionMessage Stop()
        {
            if (running)
            {
                // The flag is cleared before the service call, so the set is marked stopped even
                // when that call reports a failure.
                running = false;
                return virtualInjectionP5Service.StopVirtualInjection();
            }

            return null;
        }

        public IInjectionMessage UpdateFrequency()
        {
            if (running == false)
            {
                return null;
            }

            return virtualInjectionP5Service.UpdateFrequency(Frequency);
        }

        protected override void NewWaveFormData(MeasurementChannel channel)
        {
            if (running)
            {
                virtualInjectionP5Service.UpdateVirtualInjectionChannel(channel);
            }
        }
    }
}
