"""Writes the data file schema (TRANSYT_Schema, src/TRANSYT/TRANSYT_Schema.xsd) from the
data-model classes: one complex type per class with the children its constructor builds, in that
order; lists as repeated elements; b: attributes for unique IDs, defaults, enumerations (the values
of the *Setting classes) and the analysis, demand and result set markers. Run after changing the
data classes: python3 tools/schema/gen_schema.py"""
import os, re, sys, collections
from xml.sax.saxutils import quoteattr
sys.path.insert(0, os.path.dirname(os.path.abspath(__file__)))
from scan import load_classes, analyse, resolver, attributes_of, ROOT

NS = 'http://www.schemas.example/schemas/TRANSYT13FILE'
ROOT_CLASS = 'TRANSYTDataModel.TRANSYTData.TRANSYTDATA'

classes = load_classes()
info = analyse(classes)
resolve = resolver(classes)
by_full = {c.full: c for c in classes}

# ---------------------------------------------------------------- inheritance
inherits = {}
for c in classes:
    m = re.search(r'(?:^|:)\s*Inherits\s+([\w.]+)', '\n'.join(c.lines[:12]), re.M | re.I)
    if not m:
        src = open(ROOT + '/' + c.path, encoding='utf-8-sig', errors='replace').read()
        m = re.search(r'Class\s+%s\b[^\n]*?:\s*Inherits\s+([\w.]+)' % c.name, src, re.I)
    if m:
        inherits[c.full] = m.group(1)


def ancestors(c):
    out = []
    seen = set()
    while c is not None and c.full not in seen:
        seen.add(c.full)
        out.append(c.full)
        base = inherits.get(c.full)
        c = resolve(base, c) if base else None
    return out


DT_BY_CLASS = {
    'DataTypes.DistanceNode': 'dt:distance',
    'DataTypes.SpeedNode': 'dt:speed',
    'DataTypes.FlowPcuNode': 'dt:flow_pcu',
    'DataTypes.PcuFlowItem': 'dt:flow_pcu',
    'DataTypes.FlowNode': 'dt:flow_veh',
    # a mean delay per vehicle in seconds (AverageDelayPerVeh), shown in the average delay units
    'DataTypes.VehicleFlowItem': 'dt:averagedelay_veh',
}
SIMPLE_BY_CLASS = {
    'DataTypes.DoubleField': 'xs:decimal',
    'DataTypes.IntNode': 'xs:integer',
    'DataTypes.IntValueNode': 'xs:integer',
    'DataTypes.InverseIntNode': 'xs:integer',
    'DataTypes.IntValueField': 'xs:integer',
    'DataTypes.BoolDataItem': 'xs:boolean',
    'DataTypes.StringDataItem': 'xs:string',
    'Framework.DataModel.Types.MetaString': 'xs:string',
    'Framework.DataModel.Types.MetaCSV': 'dt:csv',
    'Framework.DataModel.Types.MetaVector': 'b:vector3d',
    'DataTypes.ColourDataItem': 'b:netcon_colour',
    'DataTypes.DateTimeNode': 'xs:time',
    'DataTypes.DateTimeDataItem': 'xs:date',
    'DataTypes.TimestampDataItem': 'xs:date',
}
# The set data groups and the element each writes per set index (Index attribute, the set's values as
# escaped text in InnerXML): declared, as the file fixer (SyncNodeWithSchema) drops what is not.
GROUPS = {'DataTypes.SimpleDataItem': 'AnalysisSetData', 'DataTypes.DemandSetNode': 'DemandSetData', 'DataTypes.ResultSetField': 'ResultSetData'}

enumerations = collections.OrderedDict()   # type name -> values
problems = []


def enum_values(c):
    text = '\n'.join(c.lines)
    cases = []
    for line in c.lines:
        if re.match(r'^\s*Case\s+"', line, re.I):
            cases += re.findall(r'"([^"]*)"', line)
    returns = []
    for line in c.lines:
        m = re.match(r'^\s*Return\s+"([^"]*)"\s*$', line, re.I)
        if m:
            returns.append(m.group(1))
    vals = [v for v in returns if v in cases] if returns and cases else (cases or returns)
    out = []
    for v in vals:
        if v not in out:
            out.append(v)
    return out


def leaf_type(typename, ctx):
    c = resolve(typename, ctx)
    if c is None:
        problems.append('unresolved leaf type %s in %s' % (typename, ctx.full))
        return 'xs:string', {}
    anc = ancestors(c)
    if c.full in GROUPS:
        return 'b:%sGroup' % GROUPS[c.full], {'minOccurs': '0', 'b:hide_from_user': 'true'}
    if c.full == 'Framework.DataModel.Types.MetaUniqueID':
        return 'xs:string', {'b:uniqueid': 'true'}
    for a in anc:
        if a in DT_BY_CLASS:
            return DT_BY_CLASS[a], {}
        if a in SIMPLE_BY_CLASS:
            return SIMPLE_BY_CLASS[a], {}
    if any(a.endswith('StringNodeBase') for a in anc):
        vals = enum_values(c)
        if not vals:
            problems.append('no enumeration values for %s' % c.full)
            return 'xs:string', {}
        name = 'Enumeration' + c.name
        enumerations[name] = vals
        return 'b:' + name, {'b:default': vals[0], 'default': vals[0]}
    problems.append('unknown leaf class %s' % c.full)
    return 'xs:string', {}


# ---------------------------------------------------------------- defaults
# Numbers without a default start at 1 (SchemaNodeHelper); these start elsewhere (weightings and
# scaling factors are percentages).
DEFAULTS = {'NetworkCycleTime': '90', 'CycleTime': '90', 'FileChangedForDemoRunsCount': '0', 'UseSequence': '1', 'GeneratePDMProfileData': 'true', 'AutoCalculate': 'true',
            'AutoCycleTime': 'true', 'SortingDirection': 'Ascending', 'ModelledTimePeriod': '60', 'MaximumGreen': '999',
            'IsSignalControlled': 'true', 'HasRestrictedFlow': 'true', 'ControllerStream': '1',
            'StopWeighting': '100', 'DelayWeighting': '100', 'AssignmentDelayWeighting': '100',
            'VehicleFlowScalingFactor': '100', 'PedestrianFlowScalingFactor': '100', 'CruiseScalingFactor': '100',
            'AllowOffsetOptimisation': 'true', 'AllowGreenSplitOptimisation': 'true', 'TimeSegmentLength': '60', 'AutoLength': 'true',
            # the summary results table shows the run's main figures until the user picks others
            'SummaryResultsShowCycleTime': 'true', 'SummaryResultsShowPI': 'true', 'SummaryResultsShowTotalDelay': 'true',
            'SummaryResultsShowHighestDOS': 'true', 'SummaryResultsShowNumberOversaturated': 'true',
            # a new analysis set (and collection) is reported and a new demand set is run: the report,
            # compare, summary table and run-all-sets take only sets with these set (ShouldIncludeSet)
            'IncludeInReport': 'true', 'RunAutomatically': 'true',
            # a new analysis set names the first demand set (its collection totals take their start time from it)
            'DemandSet': 'D1',
            # a library stage runs every cycle (the lane simulation draws its stages by this chance in %)
            'RunEveryNCycles': '1', 'ProbabilityOfRunning': '100',
            # a stream counts as oversaturated from 100% degree of saturation (network within capacity below it)
            'DOSThreshold': '100',
            # no queue storage entered: the lane simulation and the model (SignalModelBuilder.CreateStopline)
            # take a stream's length over the PCU length in each lane
            'MaxQueueStorage': '0', 'PCULength': '5.75',
            # a stream's traffic cruises at 48 km/h (30 mph), as on an urban road; at the numbers' 1 km/h a
            # vehicle took 144 s over a 40 m stream, and the lane simulation, which holds a moving vehicle's
            # place in the stream it drives into, let a short stream pass only its storage per 144 s
            'NormalCruiseSpeed': '48',
            # a new OD path permits every flow type (normal, bus, tram, pedestrian) until the user unticks one: the
            # allocation (AllocationPath.PermittedVehicleType), the OD screen's entry flow cells and its Paths tabs
            # take only permitted paths, and nothing else sets the flag
            'PermittedFlowType': 'true',
            # an OD matrix's entry flows start empty: the OD screen shows its Buses and Trams tabs only for
            # flows above 0 (frmODMatrixData.HasBusTraffic), and a path builds path segments only from 1 PCU/h
            # (ConvertTrafficStreamsToPathSegments); at the numbers' 1 a pair nobody typed sent 1 PCU/h of every
            # type, pedestrians too, down its paths
            'NormalFlow': '0', 'BusFlow': '0', 'TramFlow': '0', 'PedestrianFlow': '0',
            # only a link's walk-on-red crossing has a pedestrian gap-accepting penalty (ResultWriter writes the
            # links'); a stream's and the totals over streams start at none, not at the numbers' 1
            'PedGapAcceptingPenalty': '0',
            # a crossing's pedestrian intergreen is its clearance time (Intergreens), with 3 s more only
            # for a nearside crossing; nothing else sets a crossing's type
            'CrossingType': 'Farside'}
# Option groups that only say how results are shown (report and summary table), and a stream's path
# segments, which each run builds anew from the paths and flows of the sets it runs: changing them
# leaves the results up to date (DataChangeNotifier skips b:affectsResults="false" and its subtree).
NOT_AFFECTING_RESULTS = {'Reporting', 'SummaryResults', 'PathSegments', 'PathSegmentsFeeder'}
# The file's diagram (the root's Netcon: its views, windows, labels, backgrounds and drawing settings)
# only says how the network is drawn, so it leaves them up to date too: each diagram window, those the
# report draws its pictures in included, stores its camera as the "Zoom Out" view as it opens.
NOT_AFFECTING_RESULTS_CLASSES = {'TransytResults.NetconRoot'}
# Upper bounds the code checks values against (Schema.NumberMax).
MAXIMA = {'ModelledTimePeriod': '1440'}
# List items with no ID, keyed by a pair of fields (a matrix's flow element by its origin and destination,
# as the flow recalculator's key getters and the report's flow tables take them): b:compositeid puts both in
# the item's path (XPathResolver), else every element's path leads to the first.
COMPOSITE_IDS = {'TRANSYTDataModel.TRANSYTData.ODMatrixFlowMatrixFlowelement': {'FromLocation', 'ToLocation'},
                 'TransytResults.FlowElement': {'FromLocation', 'ToLocation'}}
# Result lists (b:result, inherited by their items) and how the totals (ResultsCalculator through
# Totaliser) combine their plain number items over streams and links and over time segments.
RESULT_LISTS = {'Results', 'NetworkResults', 'NormalResults', 'BusResults', 'TramResults'}
SUMMED = {'PerformanceIndex', 'UnweightedPerformanceIndex', 'WeightedCostOfDelay', 'WeightedCostOfStops',
          'UnweightedCostOfDelay', 'UnweightedCostOfStops', 'TotalDelay', 'TotalStops', 'UniformDelay',
          'RandomPlusOversatDelay', 'UniformStops', 'RandomStops', 'CostOfPenalties', 'ControllerStreamPenalties',
          'DegreeOfSaturationPenalty', 'PedGapAcceptingPenalty', 'ExcessQueuePenalty', 'DistanceTravelled',
          'TimeSpent', 'FuelConsumptionCruise', 'FuelConsumptionDelay', 'FuelConsumptionStops',
          'FuelConsumptionTotal', 'TotalNetworkDelay'}
HIGHEST = {'DegreeOfSaturation', 'HighestDOS'}
# Flows (PCU/h) add up over streams and are averaged over the (equal) time segments; so is a route's
# journey time, the sum of its streams' and links' times, and so are an OD matrix's entry flows (the OD
# screen's Total row and column sum them per origin and destination through the totaliser).
SUMMED_IN_SPACE = {'CalculatedFlowEnteringLTS', 'CalculatedFlowOutOfLTS', 'RouteJourneyTime', 'NormalFlow', 'BusFlow', 'TramFlow', 'PedestrianFlow',
                   'TotalFlow', 'TotalFlowPCU', 'TotalFlowVeh', 'NormalFlowPCU', 'NormalFlowVeh', 'BusFlowPCU', 'BusFlowVeh', 'TramFlowPCU', 'TramFlowVeh'}
# Means per PCU and fuel economies (as ResultWriter combines a stream's lanes) are weighted by each
# stream's entering flow, the mean speed by its time spent
# (distance over time); the weight paths are those the totaliser's weight lookup
# (LevelOfServiceValueProvider.FindNode) answers from the stream's results.
WEIGHTED = {'MeanDelayPerPCU': '../FlowsAndSignals/CalculatedFlowEnteringLTS', 'MeanStopsPerPCU': '../FlowsAndSignals/CalculatedFlowEnteringLTS',
            'MeanCruiseTimePerPCU': '../FlowsAndSignals/CalculatedFlowEnteringLTS', 'JourneyTimePerPCU': '../FlowsAndSignals/CalculatedFlowEnteringLTS',
            'MeanJourneySpeed': 'TimeSpent', 'FuelEconomyCruise': '../FlowsAndSignals/CalculatedFlowEnteringLTS',
            'FuelEconomyDelay': '../FlowsAndSignals/CalculatedFlowEnteringLTS', 'FuelEconomyStops': '../FlowsAndSignals/CalculatedFlowEnteringLTS',
            'FuelEconomyTotal': '../FlowsAndSignals/CalculatedFlowEnteringLTS'}
# Combined over the time segments only (a network total of them would mean nothing): capacities and
# the other rates are averaged as the flows are, as are greens, wasted greens and factors per cycle;
# queues, storage used, time to clear and the model's errors take the worst segment, as the degree of
# saturation does, and the reserve capacity its lowest.
OVER_TIME = dict(dict.fromkeys(['CalculatedCapacity', 'CalculatedSatFlow', 'FlowDiscrepancy', 'FlowOnRed', 'FlowDuringGreen',
                                'FlowDuringAfterGreen', 'FlowDuringGapAccepting', 'FlowDuringBeforeGreen', 'ActualGreen',
                                'EffectiveGreen', 'WastedTimeStarvation', 'WastedTimeBlockingBack', 'WastedTimeTotal',
                                'PCUFactor'], 'Average'),
                 **dict.fromkeys(['InitialQueue', 'MeanMaxQueue', 'MaxQueueStorage', 'UtilisedStorage', 'AverageLinkExcessQueue',
                                  'AverageLimitExcessQueue', 'MaxEndOfGreenQueue', 'MaxEndOfRedQueue', 'MeanMaxQueueEoTS',
                                  'MaxEndOfGreenQueueEoTS', 'MaxEndOfRedQueueEoTS', 'TxC', 'MeanModulusOfError',
                                  'WarmedUpError', 'ConvergenceMeasure'], 'Highest'), PracticalReserveCapacity='Lowest')
# Numbers the totaliser reads: these classes and those built on them (delays, flows, speeds...)
PLAIN_NUMBERS = {'DataTypes.DoubleField', 'DataTypes.IntNode'}

# ---------------------------------------------------------------- custom defaults
CUSTOM = [
    ('*/TRANSYTNetwork/NetworkOptions/TrafficOptions/Advanced/BusParameters/', {'Acceleration', 'DispersionCoefficient1', 'DispersionCoefficient2', 'Name', 'PCUFactor', 'TravelTimeCoefficient1', 'TravelTimeCoefficient2'}),
    ('*/TRANSYTNetwork/NetworkOptions/TrafficOptions/Advanced/TramParameters/', {'Acceleration', 'DispersionCoefficient1', 'DispersionCoefficient2', 'Name', 'PCUFactor', 'TravelTimeCoefficient1', 'TravelTimeCoefficient2'}),
    ('*/TRANSYTNetwork/Arms/Arm/TrafficStreams/TrafficStream/Buses/Advanced/', {'DispersionCoefficient1', 'DispersionCoefficient2', 'Acceleration', 'TravelTimeCoefficient1', 'TravelTimeCoefficient2', 'UseNetworkDefaultAcceleration'}),
    ('*/TRANSYTNetwork/Arms/Arm/TrafficStreams/TrafficStream/Trams/Advanced/', {'DispersionCoefficient1', 'DispersionCoefficient2', 'Acceleration', 'TravelTimeCoefficient1', 'TravelTimeCoefficient2', 'UseNetworkDefaultAcceleration'}),
    ('*/TRANSYTNetwork/Links/Link/Modelling/Advanced/', {'BusAcceleration', 'BusDispersionCoefficient1', 'BusDispersionCoefficient2', 'BusTravelTimeCoefficient1', 'BusTravelTimeCoefficient2', 'TramAcceleration', 'TramDispersionCoefficient1', 'TramDispersionCoefficient2', 'TramTravelTimeCoefficient1', 'TramTravelTimeCoefficient2', 'UseBusNetworkDefaultAcceleration', 'UseTramNetworkDefaultAcceleration'}),
    ('*/TRANSYTNetwork/NetworkOptions/FuelConsumption/', {'ProportionCarDiesel', 'ProportionCarPetrol', 'ProportionLGVDiesel', 'ProportionLGVPetrol', 'ProportionOGV1', 'ProportionOGV2', 'ProportionPSV'}),
]
CUSTOM_EXACT = {'*/FileDescription/DrivingSide', '*/TRANSYTNetwork/NetworkOptions/TrafficOptions/UseChileanPDM',
                '*/TRANSYTNetwork/Arms/Arm/TrafficStreams/TrafficStream/GiveWayData/AllMovements/Conflict/ControllingType',
                '*/TRANSYTNetwork/Arms/Arm/TrafficStreams/TrafficStream/GiveWayData/Movement/Conflict/ControllingType',
                '*/TRANSYTNetwork/Arms/Arm/TrafficStreams/TrafficStream/PathSegments/PathSegment/GiveWayData/Conflict/ControllingType',
                '*/TRANSYTNetwork/Arms/Arm/TrafficStreams/TrafficStream/PathSegmentsFeeder/PathSegment/GiveWayData/Conflict/ControllingType',
                '*/TRANSYTNetwork/Links/Link/GiveWayData/Conflict/ControllingType',
                '*/TRANSYTNetwork/PedestrianCrossings/PedestrianCrossing/Side/EntryLink/GiveWayData/Conflict/ControllingType',
                '*/TRANSYTNetwork/PedestrianCrossings/PedestrianCrossing/Side/ExitLink/GiveWayData/Conflict/ControllingType'}
custom_marks = collections.defaultdict(set)   # class full -> leaf names with custom defaults


def note_custom(cls_full, lookup, name):
    for prefix, names in CUSTOM:
        if lookup.startswith(prefix) and name in names and lookup == prefix + name:
            custom_marks[cls_full].add(name)
    if lookup in CUSTOM_EXACT or name == 'ScenarioName':
        custom_marks[cls_full].add(name)


# ---------------------------------------------------------------- walk the classes from the root
type_names = {}
used_type_names = set(['distance', 'speed', 'flow_pcu', 'flow_veh', 'averagedelay_veh', 'csv', 'vector3d', 'point3d', 'netcon_colour', 'colour_rgba'])
complex_types = collections.OrderedDict()   # class full -> dict(elements=[...], attributes=[...])


# The result groups of a simulator link share one type, which the program's settings windows,
# report and PI form look for (ElementType "b:VISSIMResultItems" / "b:AIMSUNResultItems").
SHARED_TYPES = {
    'TransytResults.VissimNetworkResults': 'VISSIMResultItems',
    'TransytResults.JourneyTimeResults': 'VISSIMResultItems',
    'TransytResults.ErrorResultSet': 'VISSIMResultItems',
    'TransytResults.QueueResults': 'VISSIMResultItems',
    'TransytResults.DelayResults': 'VISSIMResultItems',
    'TransytResults.AimsunNetworkResults': 'AIMSUNResultItems',
    'TransytResults.AimsunJourneyTimeResults': 'AIMSUNResultItems',
    'TransytResults.AimsunQueueResults': 'AIMSUNResultItems',
    'TransytResults.AimsunDelayResults': 'AIMSUNResultItems',
    'TransytResults.OtherResults': 'AIMSUNResultItems',
}


def type_name_for(c):
    if c.full in SHARED_TYPES:
        type_names[c.full] = SHARED_TYPES[c.full]
    if c.full not in type_names:
        name = c.name
        if name in used_type_names:
            name = c.ns.split('.')[-1] + '_' + c.name
        used_type_names.add(name)
        type_names[c.full] = name
    return type_names[c.full]


def is_data(c):
    return c is not None and c.full in info


def visit(c, lookup, stack):
    tname = type_name_for(c)
    if c.full in complex_types:
        # already built; record custom defaults for this lookup as well
        for kind, name in complex_types[c.full]['names']:
            note_custom(c.full, lookup + '/' + name, name)
        return tname
    entry = dict(elements=[], attributes=[], names=[])
    complex_types[c.full] = entry
    attrs = attributes_of(c)
    seen = set()
    for kind, typ, item, name in info[c.full]['children']:
        if kind == 'leaf':
            if name in seen:
                continue
            seen.add(name)
            xtype, extra = leaf_type(typ, c)
            leafcls = resolve(typ, c)
            if name == 'ID':
                extra = dict(extra, **{'b:uniqueid': 'true'})
            note_custom(c.full, lookup + '/' + name, name)
            if name in attrs:
                extra.pop('minOccurs', None)
                entry['attributes'].append((name, xtype, extra))
                entry['names'].append(('attr', name))
            else:
                entry['elements'].append(dict(name=name, type=xtype, extra=extra, leafcls=leafcls.full if leafcls else None, kind='leaf'))
                entry['names'].append(('leaf', name))
        elif kind == 'node':
            d = resolve(typ, c, prefer=is_data)
            if not is_data(d):
                problems.append('node type %s of %s is not a data class' % (typ, c.full))
                continue
            ename = info[d.full]['elem']
            if ename is None:
                problems.append('no element name for %s' % d.full)
                continue
            if ename in seen:
                continue
            seen.add(ename)
            entry['elements'].append(dict(name=ename, type='b:' + type_name_for(d), extra={}, kind='node', cls=d.full))
            entry['names'].append(('node', ename))
            if d.full in [s.full for s in stack]:
                continue
            visit(d, lookup + '/' + ename, stack + [d])
        else:
            d = resolve(item, c, prefer=is_data)
            if not is_data(d):
                problems.append('list item %s of %s is not a data class' % (item, c.full))
                continue
            ename = name
            if info[d.full]['elem'] and info[d.full]['elem'] != ename:
                problems.append('list %s of %s: item class %s reads element %s' % (ename, c.full, d.full, info[d.full]['elem']))
            if ename in seen:
                continue
            seen.add(ename)
            entry['elements'].append(dict(name=ename, type='b:' + type_name_for(d), extra={'minOccurs': '0', 'maxOccurs': '9999'}, kind='list', cls=d.full))
            entry['names'].append(('list', ename))
            if d.full in [s.full for s in stack]:
                continue
            visit(d, lookup + '/' + ename, stack + [d])
    return tname


root = by_full[ROOT_CLASS]
visit(root, '*', [root])

# ---------------------------------------------------------------- set markers
FLOWISH = re.compile(r'Flow|Demand|Pedestrian|Proportion|Percent|Occupancy|Initial', re.I)
NOT_IN_SETS = {'ID', 'Name', 'Description', 'Index'}
for full, entry in complex_types.items():
    names = [e['name'] for e in entry['elements']]
    has = {g: g in names for g in ('AnalysisSetDataGroup', 'DemandSetDataGroup', 'ResultSetDataGroup')}
    eligible = [e for e in entry['elements'] if e['kind'] == 'leaf' and e['name'] not in NOT_IN_SETS
                and e.get('leafcls') not in GROUPS and 'b:uniqueid' not in e['extra']]
    ds, mas = [], []
    if has['DemandSetDataGroup']:
        ds = [e for e in eligible if FLOWISH.search(e['name'])]
        if not ds:
            ds = eligible if not has['AnalysisSetDataGroup'] else eligible[:1]
        # a matrix's entry flows are in the set whole: its FlowMatrix node (a composite set sums its Flowelements)
        ds += [e for e in entry['elements'] if e['kind'] == 'node' and e['name'] == 'FlowMatrix']
    if has['AnalysisSetDataGroup']:
        mas = [e for e in eligible if e not in ds]
        if not mas and ds and len(ds) > 1:
            mas = [ds.pop()]
    for e in ds:
        e['extra']['b:DS'] = 'true'
    for e in mas:
        e['extra']['b:MAS'] = 'true'
    if has['DemandSetDataGroup'] and not ds:
        problems.append('demand set group of %s has no items' % full)
    if has['AnalysisSetDataGroup'] and not mas:
        problems.append('analysis set group of %s has no items' % full)
    if has['ResultSetDataGroup']:
        for e in entry['elements']:
            if e['kind'] in ('node', 'list') and 'Result' in e['name']:
                e['extra']['b:RS'] = 'true'
    for e in entry['elements']:
        if e['kind'] == 'leaf' and e['name'] in DEFAULTS:
            e['extra']['b:default'] = DEFAULTS[e['name']]
            if 'default' in e['extra']:
                e['extra']['default'] = DEFAULTS[e['name']]
        if e['kind'] == 'leaf' and e['name'] in MAXIMA:
            e['extra']['b:max'] = MAXIMA[e['name']]
        if e['kind'] == 'leaf' and e['name'] in COMPOSITE_IDS.get(full, ()):
            e['extra']['b:compositeid'] = 'true'
        if e['kind'] == 'node' and (e['name'] in NOT_AFFECTING_RESULTS or e['cls'] in NOT_AFFECTING_RESULTS_CLASSES):
            e['extra']['b:affectsResults'] = 'false'
        if e['kind'] == 'list' and e['name'] in RESULT_LISTS:
            e['extra']['b:result'] = 'true'
        if e['kind'] == 'leaf' and e.get('leafcls') in by_full and PLAIN_NUMBERS & set(ancestors(by_full[e['leafcls']])):
            if e['name'] in SUMMED | HIGHEST:
                aggregate = 'Sum' if e['name'] in SUMMED else 'Highest'
                e['extra']['b:spaceAggregateType'] = aggregate
                e['extra']['b:timeAggregateType'] = aggregate
            elif e['name'] in SUMMED_IN_SPACE:
                e['extra']['b:spaceAggregateType'] = 'Sum'
                e['extra']['b:timeAggregateType'] = 'Average'
            elif e['name'] in WEIGHTED:
                e['extra']['b:spaceAggregateType'] = e['extra']['b:timeAggregateType'] = 'Weighted Average'
                e['extra']['b:SpaceWeightedBy'] = e['extra']['b:TimeWeightedBy'] = WEIGHTED[e['name']]
            elif e['name'] in OVER_TIME:
                e['extra']['b:timeAggregateType'] = OVER_TIME[e['name']]
        if e['kind'] == 'leaf' and e['name'] in custom_marks.get(full, ()):
            e['extra']['b:hascustomdefault'] = 'true'
    for i, (n, t, x) in enumerate(entry['attributes']):
        if n in custom_marks.get(full, ()):
            x['b:hascustomdefault'] = 'true'

# ---------------------------------------------------------------- write
out = []
w = out.append
w('<?xml version="1.0" encoding="utf-8"?>')
w('<xs:schema xmlns:xs="http://www.w3.org/2001/XMLSchema" xmlns:b="%s" xmlns:dt="%s" targetNamespace="%s" elementFormDefault="unqualified" attributeFormDefault="unqualified">' % (NS, NS, NS))
w('  <xs:element name="TRANSYTDATA" type="b:%s"/>' % type_names[ROOT_CLASS])


def attrs_text(extra):
    return ''.join(' %s=%s' % (k, quoteattr(v)) for k, v in extra.items())


written = set()
for full, entry in complex_types.items():
    if type_names[full] in written:
        continue
    written.add(type_names[full])
    w('  <xs:complexType name="%s">' % type_names[full])
    if entry['elements']:
        w('    <xs:sequence>')
        for e in entry['elements']:
            w('      <xs:element name="%s" type="%s"%s/>' % (e['name'], e['type'], attrs_text(e['extra'])))
        w('    </xs:sequence>')
    for n, t, x in entry['attributes']:
        w('    <xs:attribute name="%s" type="%s"%s/>' % (n, t, attrs_text(x)))
    w('  </xs:complexType>')

for name, base in [('distance', 'xs:decimal'), ('speed', 'xs:decimal'), ('flow_pcu', 'xs:decimal'), ('flow_veh', 'xs:decimal'), ('averagedelay_veh', 'xs:decimal'), ('csv', 'xs:string')]:
    w('  <xs:simpleType name="%s"><xs:restriction base="%s"/></xs:simpleType>' % (name, base))
for name, vals in enumerations.items():
    w('  <xs:simpleType name="%s">' % name)
    w('    <xs:restriction base="xs:string">')
    for v in vals:
        w('      <xs:enumeration value=%s/>' % quoteattr(v))
    w('    </xs:restriction>')
    w('  </xs:simpleType>')
for item in GROUPS.values():
    w('  <xs:complexType name="%sGroup"><xs:sequence><xs:element name="%s" type="b:%s" minOccurs="0" maxOccurs="9999"/></xs:sequence></xs:complexType>' % (item, item, item))
    w('  <xs:complexType name="%s"><xs:sequence><xs:element name="InnerXML" type="xs:string"/></xs:sequence><xs:attribute name="Index" type="xs:integer"/></xs:complexType>' % item)
w('  <xs:complexType name="vector3d"><xs:sequence><xs:element name="point" type="b:point3d"/></xs:sequence></xs:complexType>')
w('  <xs:complexType name="point3d"><xs:sequence><xs:element name="x" type="xs:integer" minOccurs="0"/><xs:element name="y" type="xs:integer" minOccurs="0"/><xs:element name="z" type="xs:integer" minOccurs="0"/></xs:sequence></xs:complexType>')
w('  <xs:complexType name="netcon_colour"><xs:sequence><xs:element name="colour" type="b:colour_rgba"/></xs:sequence></xs:complexType>')
w('  <xs:complexType name="colour_rgba"><xs:sequence><xs:element name="r" type="xs:integer"/><xs:element name="g" type="xs:integer"/><xs:element name="b" type="xs:integer"/><xs:element name="a" type="xs:integer"/></xs:sequence></xs:complexType>')
w('</xs:schema>')

if __name__ == '__main__':
    target = sys.argv[1] if len(sys.argv) > 1 else os.path.join(ROOT, 'TRANSYT', 'TRANSYT_Schema.xsd')
    open(target, 'w').write('\n'.join(out) + '\n')
    print(len(complex_types), 'complex types;', len(enumerations), 'enumerations')
    for p in sorted(set(problems)):
        print('PROBLEM', p)
